' Describes where a term comes from, as a translation context. It holds source and target language
' ids, sub-language ids, terms, and project, file, row and translation ids. Each public interface
' property reads and writes a matching protected auto-property, so subclasses reach the same
' values under the m_ names. The second constructor copies every value from any IContextInfo
' implementation.
Imports TM = Dranoto.TMServer.Design
Namespace Base
Public Class ContextInfo
    Implements TM.IContextInfo

    ''' <summary>
    ''' These protected auto-properties are the backing storage, not fields; each one gets its own
    ''' hidden compiler field. Integer values start at 0 and string values at Nothing.
    ''' </summary>
    Protected Property m_SrcLangID() As Integer
    Protected Property m_TgtLangID() As Integer
    Protected Property m_SrcTerm() As String
    Protected Property m_TgtTerm() As String
    Protected Property m_ProjectID() As Integer
    Protected Property m_FileID() As Integer
    Protected Property m_RowID() As Integer
    Protected Property m_SrcSubLangID() As Integer
    Protected Property m_TgtSubLangID() As Integer
    Protected Property m_TranslationID() As Integer

    ''' <summary>
    ''' Every public property stores what it is given, with no range or null checks.
    ''' </summary>
    Public Property SrcLangID() As Integer Implements Design.IContextInfo.SrcLangID
        Get
            Return m_SrcLangID
        End Get
        Set(value As Integer)
            m_SrcLangID = value
        End Set
    End Property

    Public Property TgtLangID() As Integer Implements Design.IContextInfo.TgtLangID
        Get
            Return m_TgtLangID
        End Get
        Set(value As Integer)
            m_TgtLangID = value
        End Set
    End Property

    Public Property SrcTerm() As String Implements Design.IContextInfo.SrcTerm
        Get
            Return m_SrcTerm
        End Get
        Set(value As String)
            m_SrcTerm = value
        End Set
    End Property

    Public Property TgtTerm() As String Implements Design.IContextInfo.TgtTerm
        Get
            Return m_TgtTerm
        End Get
        Set(value As String)
            m_TgtTerm = value
        End Set
    End Property

    Public Property ProjectID() As Integer Implements Design.IContextInfo.ProjectID
        Get
            Return m_ProjectID
        End Get
        Set(value As Integer)
            m_ProjectID = value
        End Set
    End Property

    Public Property FileID() As Integer Implements Design.IContextInfo.FileID
        Get
            Return m_FileID
        End Get
        Set(value As Integer)
            m_FileID = value
        End Set
    End Property

    Public Property RowID() As Integer Implements Design.IContextInfo.RowID
        Get
            Return m_RowID
        End Get
        Set(value As Integer)
            m_RowID = value
        End Set
    End Property

    Public Property SrcSubLangID() As Integer Implements Design.IContextInfo.SrcSubLangID
        Get
            Return m_SrcSubLangID
        End Get
        Set(value As Integer)
            m_SrcSubLangID = value
        End Set
    End Property

    Public Property TgtSubLangID() As Integer Implements Design.IContextInfo.TgtSubLangID
        Get
            Return m_TgtSubLangID
        End Get
        Set(value As Integer)
            m_TgtSubLangID = value
        End Set
    End Property

    Public Property TranslationID() As Integer Implements Design.IContextInfo.TranslationID
        Get
            Return m_TranslationID
        End Get
        Set(value As Integer)
            m_TranslationID = value
        End Set
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies all ten values through the public setters, so the new object starts with the same ids
    ''' and terms as the source. Strings are immutable, so sharing them with the source is harmless.
    ''' </summary>
    Public Sub New(ByVal BaseContextInfo As TM.IContextInfo)
        ' Runs the empty parameterless constructor first, so all values begin at their defaults
        ' before copying.
        Me.New()
        ' Throws ArgumentNullException with the parameter name before anything is copied.
        If (BaseContextInfo Is Nothing) Then
            Throw New ArgumentNullException("BaseContextInfo")
        End If
        Me.SrcLangID = BaseContextInfo.SrcLangID
        Me.TgtLangID = BaseContextInfo.TgtLangID
        Me.SrcTerm = BaseContextInfo.SrcTerm
        Me.TgtTerm = BaseContextInfo.TgtTerm
        Me.ProjectID = BaseContextInfo.ProjectID
        Me.FileID = BaseContextInfo.FileID
        Me.RowID = BaseContextInfo.RowID
        Me.SrcSubLangID = BaseContextInfo.SrcSubLangID
        Me.TgtSubLangID = BaseContextInfo.TgtSubLangID
        Me.TranslationID = BaseContextInfo.TranslationID
    End Sub
End Class
End Namespace
