' Identifies a file within a project by its project id, file id and name. Equals and GetHashCode
' both use all three values, so equal files hash alike and can serve as dictionary keys. CompareTo
' orders by name only, so sorting groups files by name regardless of their ids.
Imports TM = Dranoto.TMServer.Design
Imports System
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices

Namespace Base
<Serializable(), _
ComVisible(True), _
Guid("FCEA8E0E-E882-42C0-870D-A1E0FA0B3797"), _
ClassInterface(ClassInterfaceType.None), _
ProgId("Dranoto_TMServer_Base.File"), _
XmlRoot("File", Namespace:="http://www.tmvendor.example/schema/TMServer", IsNullable:=False)> _
Public Class File
    Implements TM.IFile
    Implements IComparable


    ''' <summary>
    ''' Integer.MinValue marks an id that has never been set, which keeps it distinct from a real id
    ''' of 0.
    ''' </summary>
    Private Const DEFAULT_INT_VALUE As Integer = Integer.MinValue
    Private Const DEFAULT_STRING_VALUE As String = ""

    Protected m_PrjID As Integer = DEFAULT_INT_VALUE
    Protected m_FileID As Integer = DEFAULT_INT_VALUE
    Protected m_FileName As String = DEFAULT_STRING_VALUE


    ''' <summary>
    ''' Only an object whose runtime type is exactly File can be equal, so a subclass instance never
    ''' is. PrjID, FileID and FileName must all match.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim f As File
        If obj IsNot Nothing AndAlso obj.[GetType]() Is GetType(File) Then
            f = CType(obj, File)
            ' The shared String.Equals treats two Nothing names as equal.
            If f.PrjID = Me.PrjID AndAlso f.FileID = Me.FileID AndAlso String.Equals(f.FileName, Me.FileName) Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Property PrjID() As Integer Implements TM.IFile.PrjID
        Get
            Return Me.m_PrjID
        End Get
        Set(ByVal Value As Integer)
            Me.m_PrjID = Value
        End Set
    End Property
    Public Property FileID() As Integer Implements TM.IFile.FileID
        Get
            Return Me.m_FileID
        End Get
        Set(ByVal Value As Integer)
            Me.m_FileID = Value
        End Set
    End Property
    Public Property FileName() As String Implements TM.IFile.FileName
        Get
            Return Me.m_FileName
        End Get
        Set(ByVal Value As String)
            Me.m_FileName = Value
        End Set
    End Property

    Public Overrides Function GetHashCode() As Integer
        Dim hash As Integer
        ' XOR of the two id hashes; for Integer the hash is the value itself. For example, FileID
        ' 5 and PrjID 3 give 5 Xor 3 = 6, and so do FileID 3 and PrjID 5.
        hash = Me.FileID.GetHashCode() Xor Me.PrjID.GetHashCode()
        ' A Nothing name adds nothing, so the hash then depends on the ids alone.
        If Me.FileName IsNot Nothing Then
            hash = hash Xor Me.FileName.GetHashCode()
        End If
        Return hash
    End Function

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Assigns through the properties, with no validation.
    ''' </summary>
    Public Sub New(ByVal PrjID As Integer, ByVal FileID As Integer, ByVal FileName As String)
        Me.PrjID = PrjID
        Me.FileID = FileID
        Me.FileName = FileName
    End Sub

    Public Function CompareTo(ByVal x As Object) As Integer Implements System.IComparable.CompareTo
        ' Throws InvalidCastException if x is not a File. If x is Nothing, f is Nothing and the
        ' next line throws NullReferenceException.
        Dim f As File = CType(x, File)
        ' Culture-sensitive comparison of names only, where Nothing sorts before any string. Two
        ' files with the same name in different projects compare as 0 even though Equals is False.
        Return String.Compare(Me.FileName, f.FileName)
    End Function

End Class
End Namespace
