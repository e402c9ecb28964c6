Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base
Imports System.Xml.Serialization
Imports Dranoto.TMServer.Design
Imports System.Globalization

Namespace Base


    ''' <summary>
    ''' Represents the result of adding, deleting or updating an element or the relation 
    ''' between two elements of the terminology. (i.e. Adding a lemma, adding a translation, ...)
    ''' Also represents the failure or success of the operation, reporting DB updates.
    ''' </summary>
    <Serializable()> _
    <XmlRoot("addTerminologyResult", [Namespace]:="http://www.dranoto.com/schema/TMServer", IsNullable:=True)> _
    <Guid("F3A28803-0ACF-47ab-953D-5975E5F1F613")> _
    <ComVisible(True)> _
    <ProgId("Dranoto_TMServer_Base.AddTerminologyResult")> _
    <ClassInterface(ClassInterfaceType.None)> _
    Public Class TerminologyResult
        Inherits EngineResult
        Implements ITerminologyResult

#Region "Constructors"
        ''' <summary>
        ''' The XML root and ProgId say "addTerminologyResult"/"AddTerminologyResult" rather than
        ''' the class name. Existing XML documents and COM clients depend on those names.
        ''' </summary>
        Public Sub New()
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Error description in case of error trying to add the element.
        ''' </summary>
        Public Property ErrorDescription() As String Implements ITerminologyResult.ErrorDescription
            Get
                Return m_ErrorDescription
            End Get
            Set(ByVal value As String)
                m_ErrorDescription = value
            End Set
        End Property

        Public Function IsSuccess() As Boolean Implements ITerminologyResult.IsSuccess
            Dim res As Boolean = True
            Dim flag As TerminologyOperationResults
            ' Only the Failure and InvalidAttributeToken bits decide the result. Other flags set
            ' alongside them do not affect it.
            flag = Me.OperationResult And (TerminologyOperationResults.Failure Or TerminologyOperationResults.InvalidAttributeToken)
            If flag <> TerminologyOperationResults.NoChanges Then
                res = False
            End If
            Return res
        End Function

        ''' <summary>
        ''' Represents the result of the operation
        ''' </summary>
        Public Property OperationResult() As TerminologyOperationResults Implements ITerminologyResult.OperationResult
            Get
                Return m_OperationResult
            End Get
            Set(ByVal value As TerminologyOperationResults)
                m_OperationResult = value
            End Set
        End Property

        ''' <summary>
        ''' Identifier for the new generated relation (when AddFailure is not set)
        ''' </summary>
        Public Property RelationID() As Integer Implements ITerminologyResult.RelationID
            Get
                Return m_RelationID
            End Get
            Set(ByVal value As Integer)
                m_RelationID = value
            End Set
        End Property

        ''' <summary>
        ''' Identifier for the new generated Source Lemma
        ''' </summary>
        Public Property SrcLemmaID() As Integer Implements ITerminologyResult.SrcLemmaID
            Get
                Return m_SrcLemmaID
            End Get
            Set(ByVal value As Integer)
                m_SrcLemmaID = value
            End Set
        End Property

        ''' <summary>
        ''' Identifier for the new generated target Lemma
        ''' </summary>
        Public Property TgtLemmaID() As Integer Implements ITerminologyResult.TgtLemmaID
            Get
                Return m_TgtLemmaID
            End Get
            Set(ByVal value As Integer)
                m_TgtLemmaID = value
            End Set
        End Property

        ''' <summary>
        ''' Read-only for COM, and set through SetDeletedRelationsCount. Being read-only, it is not
        ''' written to XML.
        ''' </summary>
        Public ReadOnly Property DeletedRelationsCount() As Integer Implements ITerminologyResult.DeletedRelationsCount
            Get
                Return m_DeletedRelationsCount
            End Get
        End Property
#End Region


#Region "Methods"

        Public Sub SetDeletedRelationsCount(newCount As Integer)
            Me.m_DeletedRelationsCount = newCount
        End Sub
        ''' <summary>
        ''' Compares this object with other distinct to NULL, comparing the values
        ''' that build the hash code to determine if they are the same.
        ''' </summary>
        ''' <param name="obj">Object to compare with</param>
        ''' <returns>True if the objects are the same, False in other case or if the 
        ''' object to compare with is different.</returns>
        Public Overrides Function Equals(ByVal obj As [Object]) As Boolean
            Dim add As TerminologyResult
            If obj Is Nothing OrElse obj.GetType IsNot GetType(TerminologyResult) Then
                Return False
            End If
            add = CType(obj, TerminologyResult)
            Return add.OperationResult = Me.OperationResult AndAlso add.RelationID = Me.RelationID AndAlso _
                add.SrcLemmaID = Me.SrcLemmaID AndAlso add.TgtLemmaID = Me.TgtLemmaID AndAlso _
                String.Equals(add.ProxyId, ProxyId) AndAlso String.Equals(add.ErrorDescription, ErrorDescription)
        End Function

        ''' <summary>
        ''' Builds a hash code using the values this object holds. 
        ''' It uses the XOR operator to relate the values to build the hash code.
        ''' </summary>
        ''' <returns>An integer with the hash code.</returns>
        Public Overrides Function GetHashCode() As Integer
            Dim hash As Integer

            ' DeletedRelationsCount is not part of the hash. ProxyId and ErrorDescription are
            ' skipped when Nothing. Unset IDs are all Integer.MinValue, and MinValue XOR MinValue
            ' XOR MinValue is MinValue.
            hash = Me.OperationResult.GetHashCode Xor Me.RelationID.GetHashCode Xor Me.SrcLemmaID.GetHashCode Xor Me.TgtLemmaID.GetHashCode
            If Not ProxyId Is Nothing Then
                hash = hash Xor ProxyId.GetHashCode
            End If
            If Not ErrorDescription Is Nothing Then
                hash = hash Xor ErrorDescription.GetHashCode
            End If
            Return hash
        End Function

        Public Overrides Function ToString() As String
            ' One value per line, with numbers formatted in the invariant culture.
            Return Me.RelationID.ToString(CultureInfo.InvariantCulture) + System.Environment.NewLine + _
                Me.SrcLemmaID.ToString(CultureInfo.InvariantCulture) + System.Environment.NewLine + _
                Me.TgtLemmaID.ToString(CultureInfo.InvariantCulture) + System.Environment.NewLine + _
                Me.OperationResult.ToString + System.Environment.NewLine + _
                Me.ErrorDescription
        End Function

#End Region

#Region "Attributes"

    Protected m_ErrorDescription As String = ""
    Protected m_OperationResult As TerminologyOperationResults = TerminologyOperationResults.NoChanges
    ''' <summary>
    ''' Integer.MinValue marks an ID that has not been assigned, distinguishing it from 0.
    ''' </summary>
    Protected m_RelationID As Integer = Integer.MinValue
    Protected m_SrcLemmaID As Integer = Integer.MinValue
    Protected m_TgtLemmaID As Integer = Integer.MinValue
    Protected m_DeletedRelationsCount As Integer

#End Region

    End Class
End Namespace
