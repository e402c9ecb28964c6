' Serializable data carriers for translation projects: sentences, per-language translations,
' packages with their task and reference files, package tasks and comments, statistics and manager
' settings. Two result types report the outcome of project and package operations as flag values.
' Most classes are plain property bags over fields, with no validation and no links enforced
' between them. The COM-visible classes use ClassInterfaceType.None, so COM clients reach them
' only through their explicit interfaces, and XmlRoot attributes let XmlSerializer write them as
' document roots. ProjectPackageInfo pairs each part of a package with an action value and exposes
' its interface-typed reference-file array to XML through a concrete array property.
Imports Dranoto.TMServer.Design
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices

Namespace Base

    'The ProjectSentence object holds the data for a sentence.
    '   PrjID, Fileid and Rowid identify a sentence uniquely.

    <XmlRootAttribute(ElementName:="ProjectSentence", Namespace:="http://www.tmvendor.example/schema/TMServer")> _
    <Serializable()> _
    <ComVisible(True)> _
    <Guid("450EE0DF-A17A-4D5E-A049-D1CFC083E101")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ProgId("Dranoto_TMServer_Base.ProjectSentence")> _
    Public Class ProjectSentence
        Implements IProjectSentence


        ''' <summary>
        ''' None of the key parts is validated here; a new instance holds 0, 0 and Nothing until a
        ''' caller sets them.
        ''' </summary>
        Protected m_PrjID As Integer
        Protected m_FileID As Integer
        ''' <summary>
        ''' The row key is a String rather than a number, so matching on it relies on string
        ''' equality, and a Nothing row id is possible.
        ''' </summary>
        Protected m_RowID As String
        ''' <summary>
        ''' Stored exactly as given; nothing in this class computes it from other sentences.
        ''' </summary>
        Protected m_Duplicate As Boolean
        ''' <summary>
        ''' No range check: zero or negative counts are kept as set.
        ''' </summary>
        Protected m_WordCount As Integer

        ''' <summary>
        ''' Every property in this class reads or writes its field directly, with no validation or
        ''' side effects, and implements the matching IProjectSentence member; with
        ''' ClassInterfaceType.None, COM clients reach these values only through that interface.
        ''' </summary>
        Public Property PrjID() As Integer Implements IProjectSentence.PrjID
            Get
                Return m_PrjID
            End Get

            Set(ByVal value As Integer)
                m_PrjID = value
            End Set
        End Property

        Public Property FileID() As Integer Implements IProjectSentence.FileID
            Get
                Return m_FileID
            End Get

            Set(ByVal value As Integer)
                m_FileID = value
            End Set
        End Property

        ''' <summary>
        ''' An empty string and Nothing stay different values here and also after XML serialization,
        ''' since XmlSerializer omits a Nothing string but writes an empty element for an empty one.
        ''' </summary>
        Public Property RowID() As String Implements IProjectSentence.RowID
            Get
                Return m_RowID
            End Get

            Set(ByVal value As String)
                m_RowID = value
            End Set
        End Property

        Public Property Duplicate() As Boolean Implements IProjectSentence.Duplicate
            Get
                Return m_Duplicate
            End Get

            Set(ByVal value As Boolean)
                m_Duplicate = value
            End Set
        End Property

        Public Property WordCount() As Integer Implements IProjectSentence.WordCount
            Get
                Return m_WordCount
            End Get

            Set(ByVal value As Integer)
                m_WordCount = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Holds one translation record with the same PrjID, FileID and RowID fields as ProjectSentence
    ''' plus a language id, a score, a match type, status flags and an edit stamp. As with
    ''' ProjectSentence, COM sees it only through IProjectSentenceTranslation, and the XmlRoot
    ''' attribute names the element when it is serialized as a root.
    ''' </summary>
    <XmlRootAttribute(ElementName:="ProjectSentenceTranslation", Namespace:="http://www.tmvendor.example/schema/TMServer")> _
    <Serializable()> _
    <ComVisible(True)> _
    <Guid("FC7487E9-BF71-42EF-A1BC-2B72E0EF15FF")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ProgId("Dranoto_TMServer_Base.ProjectSentenceTranslation")> _
    Public Class ProjectSentenceTranslation
        Implements IProjectSentenceTranslation


        ''' <summary>
        ''' This class does not check that a ProjectSentence with the same PrjID, FileID and RowID
        ''' exists, and it does not check the language id either.
        ''' </summary>
        Protected m_PrjID As Integer
        Protected m_FileID As Integer
        Protected m_RowID As String
        Protected m_LangID As Integer
        ''' <summary>
        ''' Stored as given; this class applies no range to the score and does not relate it to
        ''' m_MatchType.
        ''' </summary>
        Protected m_Score As Integer
        ''' <summary>
        ''' Starts at the enum's zero value until set; this class never derives it from m_Score.
        ''' </summary>
        Protected m_MatchType As ProjectSentenceMatchTypes
        ''' <summary>
        ''' The Boolean flags from here through m_DoNotSend are independent: setting one never
        ''' changes another, so any combination, such as Locked together with DoNotSend, is left to
        ''' callers.
        ''' </summary>
        Protected m_MultipleMatches As Boolean
        Protected m_Propagated As Boolean
        Protected m_Guaranteed As Boolean
        ''' <summary>
        ''' Starts at the enum's zero value; no transitions between statuses are enforced here.
        ''' </summary>
        Protected m_Status As ProjectSentenceStatus
        Protected m_Locked As Boolean
        Protected m_DoNotSend As Boolean

        ''' <summary>
        ''' Date.MinValue until set, and XmlSerializer writes that value like any other date.
        ''' </summary>
        Protected m_DateStamp As Date
        ''' <summary>
        ''' Nothing until set; while it is Nothing, XmlSerializer leaves the element out.
        ''' </summary>
        Protected m_UserNick As String

        ''' <summary>
        ''' As in ProjectSentence, each property here is a direct field accessor implementing the
        ''' IProjectSentenceTranslation member of the same name.
        ''' </summary>
        Public Property PrjID() As Integer Implements IProjectSentenceTranslation.PrjID
            Get
                Return m_PrjID
            End Get

            Set(ByVal value As Integer)
                m_PrjID = value
            End Set
        End Property

        Public Property FileID() As Integer Implements IProjectSentenceTranslation.FileID
            Get
                Return m_FileID
            End Get

            Set(ByVal value As Integer)
                m_FileID = value
            End Set
        End Property

        Public Property RowID() As String Implements IProjectSentenceTranslation.RowID
            Get
                Return m_RowID
            End Get

            Set(ByVal value As String)
                m_RowID = value
            End Set
        End Property

        Public Property LangID() As Integer Implements IProjectSentenceTranslation.LangID
            Get
                Return m_LangID
            End Get

            Set(ByVal value As Integer)
                m_LangID = value
            End Set
        End Property

        Public Property Score() As Integer Implements IProjectSentenceTranslation.Score
            Get
                Return m_Score
            End Get

            Set(ByVal value As Integer)
                m_Score = value
            End Set
        End Property

        Public Property MatchType() As ProjectSentenceMatchTypes Implements IProjectSentenceTranslation.MatchType
            Get
                Return m_MatchType
            End Get

            Set(ByVal value As ProjectSentenceMatchTypes)
                m_MatchType = value
            End Set
        End Property

        Public Property MultipleMatches() As Boolean Implements IProjectSentenceTranslation.MultipleMatches
            Get
                Return m_MultipleMatches
            End Get

            Set(ByVal value As Boolean)
                m_MultipleMatches = value
            End Set
        End Property

        Public Property Propagated() As Boolean Implements IProjectSentenceTranslation.Propagated
            Get
                Return m_Propagated
            End Get

            Set(ByVal value As Boolean)
                m_Propagated = value
            End Set
        End Property

        Public Property Guaranteed() As Boolean Implements IProjectSentenceTranslation.Guaranteed
            Get
                Return m_Guaranteed
            End Get

            Set(ByVal value As Boolean)
                m_Guaranteed = value
            End Set
        End Property

        Public Property Status() As ProjectSentenceStatus Implements IProjectSentenceTranslation.Status
            Get
                Return m_Status
            End Get

            Set(ByVal value As ProjectSentenceStatus)
                m_Status = value
            End Set
        End Property

        Public Property Locked() As Boolean Implements IProjectSentenceTranslation.Locked
            Get
                Return m_Locked
            End Get

            Set(ByVal value As Boolean)
                m_Locked = value
            End Set
        End Property

        Public Property DoNotSend() As Boolean Implements IProjectSentenceTranslation.DoNotSend
            Get
                Return m_DoNotSend
            End Get

            Set(ByVal value As Boolean)
                m_DoNotSend = value
            End Set
        End Property

        ''' <summary>
        ''' DateStamp and UserNick are set independently; nothing updates the stamp when another
        ''' property changes.
        ''' </summary>
        Public Property DateStamp() As Date Implements IProjectSentenceTranslation.DateStamp
            Get
                Return m_DateStamp
            End Get
            Set(value As Date)
                m_DateStamp = value
            End Set
        End Property

        Public Property UserNick() As String Implements IProjectSentenceTranslation.UserNick
            Get
                Return m_UserNick
            End Get
            Set(value As String)
                m_UserNick = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Reports the outcome of a project operation as a ProjectOperationResults flag value plus an
    ''' error text. IsNullable:=True lets a Nothing result be serialized as a nil root element, and
    ''' ProxyId, which Equals and GetHashCode compare, comes from EngineResult.
    ''' </summary>
    <XmlRootAttribute(ElementName:="ProjectResult", IsNullable:=True, Namespace:="http://www.tmvendor.example/schema/TMServer")> _
    <Serializable()> _
    <ComVisible(True)> _
    <Guid("B8F60423-910A-464C-A3AE-2770981103AC")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ProgId("Dranoto_TMServer_Base.ProjectResult")> _
    Public Class ProjectResult
        Inherits EngineResult
        Implements IProjectResult

        ''' <summary>
        ''' Starts as an empty string rather than Nothing, so ToString and Equals work with text on
        ''' a fresh result; the setter still accepts Nothing, which GetHashCode guards against.
        ''' </summary>
        Protected m_ErrorDescription As String = ""

        Public Property ErrorDescription() As String Implements IProjectResult.ErrorDescription
            Get
                Return m_ErrorDescription
            End Get

            Set(ByVal value As String)
                m_ErrorDescription = value
            End Set
        End Property

        ''' <summary>
        ''' Decides success from the flag value alone by applying two masks in order: change flags
        ''' first, then permission-denied and Failure flags. ErrorDescription is never consulted, so
        ''' a result with text but no failure flag still reports success.
        ''' </summary>
        Public Function IsSuccess() As Boolean Implements IProjectResult.IsSuccess
            Dim ProjectOR As ProjectOperationResults
            ' Starting at True means a value with no bit from either mask counts as success.
            Dim Res As Boolean = True

            ' The first mask collects every added, deleted and updated flag, and any match returns
            ' True at once, so a change wins over denial or Failure bits set in the same value;
            ' for example, FilesAdded Or AddSentencesPermissionDenied returns True here.
            ProjectOR = Me.m_OperationResult And _
                (ProjectOperationResults.ProjectAdded Or _
                ProjectOperationResults.ProjectDeleted Or _
                ProjectOperationResults.ProjectUpdated Or _
                ProjectOperationResults.LanguagesAdded Or _
                ProjectOperationResults.LanguagesDeleted Or _
                ProjectOperationResults.LanguagesUpdated Or _
                ProjectOperationResults.FilesAdded Or _
                ProjectOperationResults.FilesDeleted Or _
                ProjectOperationResults.FilesUpdated Or _
                ProjectOperationResults.SentencesAdded Or _
                ProjectOperationResults.SentencesDeleted Or _
                ProjectOperationResults.SentencesUpdated Or _
                ProjectOperationResults.TranslationsAdded Or _
                ProjectOperationResults.TranslationsDeleted Or _
                ProjectOperationResults.TranslationsUpdated)
            If ProjectOR <> ProjectOperationResults.NoChanges Then
                Res = True
                Return Res
            End If

            ' Reached only when no change flag is set; this mask holds every permission-denied
            ' flag plus Failure. For example, UpdateProjectPermissionDenied alone returns False,
            ' while a value with bits in neither mask falls through and returns True.
            ProjectOR = Me.m_OperationResult And _
              (ProjectOperationResults.AddProjectPermissionDenied Or _
                ProjectOperationResults.DeleteProjectPermissionDenied Or _
                ProjectOperationResults.UpdateProjectPermissionDenied Or _
                ProjectOperationResults.AddLanguagesPermissionDenied Or _
                ProjectOperationResults.DeleteLanguagesPermissionDenied Or _
                ProjectOperationResults.UpdateLanguagesPermissionDenied Or _
                ProjectOperationResults.AddFilesPermissionDenied Or _
                ProjectOperationResults.DeleteFilesPermissionDenied Or _
                ProjectOperationResults.UpdateFilesPermissionDenied Or _
                ProjectOperationResults.AddSentencesPermissionDenied Or _
                ProjectOperationResults.UpdateSentencesPermissionDenied Or _
                ProjectOperationResults.DeleteSentencesPermissionDenied Or _
                ProjectOperationResults.AddTranslationsPermissionDenied Or _
                ProjectOperationResults.DeleteTranslationsPermissionDenied Or _
                ProjectOperationResults.UpdateTranslationsPermissionDenied Or _
                ProjectOperationResults.Failure)
            If ProjectOR <> ProjectOperationResults.NoChanges Then
                Res = False
                Return Res
            End If
            ' Neither mask matched, so the initial True stands.
            Return Res
        End Function

        ''' <summary>
        ''' Starts at NoChanges; IsSuccess, Equals, GetHashCode and ToString all read the flag value
        ''' from this field.
        ''' </summary>
        Protected m_OperationResult As ProjectOperationResults = ProjectOperationResults.NoChanges

        Public Property OperationResult() As ProjectOperationResults Implements IProjectResult.OperationResult
            Get
                Return m_OperationResult
            End Get

            Set(ByVal value As ProjectOperationResults)
                m_OperationResult = value
            End Set
        End Property

        ''' <summary>
        ''' Two results count as equal when OperationResult, ProxyId and ErrorDescription match, and
        ''' any other state is not compared.
        ''' </summary>
        Public Overloads Overrides Function Equals(obj As Object) As Boolean
            Dim Other As ProjectResult

            If obj Is Nothing Then
                Return False
            End If
            ' Exact type match rather than TypeOf, so an instance of a subclass never equals a
            ' ProjectResult, and the test gives the same answer in both directions.
            If Not obj.GetType Is GetType(ProjectResult) Then
                Return False
            End If
            Other = DirectCast(obj, ProjectResult)

            ' Shared String.Equals treats two Nothing values as equal and Nothing versus an empty
            ' string as different, so a description set to Nothing does not match the default
            ' empty one.
            If Other.OperationResult = Me.OperationResult AndAlso String.Equals(Other.ProxyId, Me.ProxyId) AndAlso _
               String.Equals(Other.ErrorDescription, Me.ErrorDescription) Then
                Return True
            Else
                Return False
            End If


        End Function

        ''' <summary>
        ''' Combines the same three values that Equals compares, so equal results give equal hashes;
        ''' a Nothing ProxyId or ErrorDescription is skipped rather than dereferenced.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim h As Integer

            ' An enum's GetHashCode depends on its underlying value, so two results with the same
            ' flags start from the same number.
            h = Me.OperationResult.GetHashCode

            If Not Me.ProxyId Is Nothing Then _
               h = h Xor Me.ProxyId.GetHashCode()
            If Not Me.ErrorDescription Is Nothing Then _
                h = h Xor Me.ErrorDescription.GetHashCode()
            Return h
        End Function

        ''' <summary>
        ''' The text is the flag value's ToString, a newline, then the description; the &amp;
        ''' operator turns a Nothing description into empty text, so the output then ends in that
        ''' newline.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.OperationResult.ToString & Environment.NewLine & Me.ErrorDescription
        End Function


    End Class
    ''' <summary>
    ''' Groups a package, its task file and its reference files, each paired with a
    ''' ProjectInfoActions value stored beside it. Serialization goes through
    ''' XmlSerializationReferenceFiles for the reference files, and IsNullable:=False on the root
    ''' means a Nothing instance is not written as a nil element.
    ''' </summary>
    <Serializable()> _
    <ComVisible(True)> _
    <Guid("A09D9679-33B8-4907-91FE-E86432F59B08")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ProgId("Dranoto_TMServer_Base.ProjectPackageInfo")> _
    <XmlRootAttribute(ElementName:="ProjectPackageInfo", Namespace:="http://www.tmvendor.example/schema/TMServer", IsNullable:=False)> _
    Public Class ProjectPackageInfo
        Implements IProjectPackageInfo

        'Package information
        Protected m_Package As ProjectPackage
        'Package action
        Protected m_PackageAction As ProjectInfoActions
        'Package's task file information
        Protected m_TaskFile As ProjectPackageTaskFile
        'Task file action
        Protected m_TaskFileAction As ProjectInfoActions
        'Package's reference files information
        Protected m_ReferenceFiles() As IProjectPackageReferenceFile
        'Reference files action
        Protected m_ReferenceFilesAction As ProjectInfoActions

        Public Property Package As ProjectPackage Implements IProjectPackageInfo.Package
            Get
                Return m_Package
            End Get
            Set(value As ProjectPackage)
                m_Package = value
            End Set
        End Property

        ''' <summary>
        ''' Each action value is stored independently of its part, so an action set for a part that
        ''' is still Nothing is kept as is.
        ''' </summary>
        Public Property PackageAction As ProjectInfoActions Implements IProjectPackageInfo.PackageAction
            Get
                Return m_PackageAction
            End Get
            Set(value As ProjectInfoActions)
                m_PackageAction = value
            End Set
        End Property

        Public Property TaskFile As ProjectPackageTaskFile Implements IProjectPackageInfo.TaskFile
            Get
                Return m_TaskFile
            End Get
            Set(value As ProjectPackageTaskFile)
                m_TaskFile = value
            End Set
        End Property

        Public Property TaskFileAction As ProjectInfoActions Implements IProjectPackageInfo.TaskFileAction
            Get
                Return m_TaskFileAction
            End Get
            Set(value As ProjectInfoActions)
                m_TaskFileAction = value
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer cannot serialize an array of an interface type, so this property is hidden
        ''' from XML, and XmlSerializationReferenceFiles carries the same data as concrete objects.
        ''' </summary>
        <XmlIgnore()> _
        Public Property ReferenceFiles As IProjectPackageReferenceFile() Implements IProjectPackageInfo.ReferenceFiles
            Get
                Return m_ReferenceFiles
            End Get
            Set(value As IProjectPackageReferenceFile())
                m_ReferenceFiles = value
            End Set
        End Property

        ''' <summary>
        ''' XML-facing view of m_ReferenceFiles. The getter builds a new ProjectPackageReferenceFile
        ''' array on each call, and the setter stores the deserialized array straight into the
        ''' shared field, so both properties always read and write the same storage.
        ''' </summary>
        Public Property XmlSerializationReferenceFiles() As ProjectPackageReferenceFile()
            Get
                If Not m_ReferenceFiles Is Nothing Then
                    ' Sizing with 0 To Length - 1 keeps the same length; an empty source gives v(0
                    ' To -1), which is a valid zero-length array.
                    Dim v(0 To m_ReferenceFiles.Length - 1) As ProjectPackageReferenceFile
                    For i = 0 To m_ReferenceFiles.Length - 1
                        ' CType here is a reference cast, so v holds the same objects, not copies;
                        ' an element of another IProjectPackageReferenceFile implementation throws
                        ' InvalidCastException, and a Nothing element stays Nothing.
                        v(i) = CType(m_ReferenceFiles(i), ProjectPackageReferenceFile)
                    Next
                    Return v
                Else
                    ' A Nothing array stays Nothing, so XmlSerializer omits the element instead of
                    ' writing an empty list.
                    Return Nothing
                End If
            End Get
            Set(ByVal value As ProjectPackageReferenceFile())
                ' Stores the concrete array itself in the interface-typed field through array
                ' covariance; after that, writing an element of a different
                ' IProjectPackageReferenceFile implementation into that array throws
                ' ArrayTypeMismatchException.
                m_ReferenceFiles = value
            End Set
        End Property

        ''' <summary>
        ''' Does the same as the ReferenceFiles setter: it keeps the caller's array reference, so
        ''' later changes to that array's elements show through here. The ByRef parameter is only
        ''' read, never reassigned.
        ''' </summary>
        Public Sub SetReferenceFiles(ByRef theFiles As IProjectPackageReferenceFile()) Implements IProjectPackageInfo.SetReferenceFiles
            m_ReferenceFiles = theFiles

        End Sub

        ''' <summary>
        ''' Set independently of m_ReferenceFiles; it is not checked against whether ReferenceFiles
        ''' is Nothing or empty.
        ''' </summary>
        Public Property ReferenceFilesAction As ProjectInfoActions Implements IProjectPackageInfo.ReferenceFilesAction
            Get
                Return m_ReferenceFilesAction
            End Get
            Set(value As ProjectInfoActions)
                m_ReferenceFilesAction = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Describes one reference file of a package together with its optional binary content. The
    ''' FileContent setter keeps a retrieval flag in step with whether content is present, while
    ''' SetFileContent and direct writes to the flag do not.
    ''' </summary>
    <Serializable()> _
    <ComVisible(True)> _
    <Guid("E659D444-C923-491F-A2CF-652C653AE3A9")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ProgId("Dranoto_TMServer_Base.ProjectPackageReferenceFile")> _
    <XmlRootAttribute(ElementName:="ProjectPackageReferenceFile", Namespace:="http://www.tmvendor.example/schema/TMServer", IsNullable:=False)> _
    Public Class ProjectPackageReferenceFile
        Implements IProjectPackageReferenceFile

        'Reference file unique id
        Protected m_FileID As Integer

        'Id of the package the reference file belongs to
        Protected m_PackageID As Integer

        'Reference file name
        Protected m_Name As String

        'Content type of the reference file
        Protected m_ContentType As String

        'File size
        Protected m_Size As Long

        ''' <summary>
        ''' Raw file bytes, which XmlSerializer writes as base64 text; nothing keeps m_Size in step
        ''' with this array's length.
        ''' </summary>
        Protected m_FileContent() As Byte

        'Indicates if the binary content of the reference file has been uploaded or retrieved
        Protected m_FileContentRetrieved As Boolean

        'Date and time when the reference file was created
        Protected m_UploadedOn As DateTime

        'User name that sent the reference file
        Protected m_UploadedBy As String

        Public Property FileID As Integer Implements IProjectPackageReferenceFile.FileID
            Get
                Return m_FileID
            End Get
            Set(value As Integer)
                m_FileID = value
            End Set
        End Property

        ''' <summary>
        ''' Not checked against the PackageID of any ProjectPackage.
        ''' </summary>
        Public Property PackageID As Integer Implements IProjectPackageReferenceFile.PackageID
            Get
                Return m_PackageID
            End Get
            Set(value As Integer)
                m_PackageID = value
            End Set
        End Property

        Public Property Name As String Implements IProjectPackageReferenceFile.Name
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property

        Public Property ContentType As String Implements IProjectPackageReferenceFile.ContentType
            Get
                Return m_ContentType
            End Get
            Set(value As String)
                m_ContentType = value
            End Set
        End Property

        Public Property Size As Long Implements IProjectPackageReferenceFile.Size
            Get
                Return m_Size
            End Get
            Set(value As Long)
                m_Size = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other accessors here, the setter has a side effect on FileContentRetrieved.
        ''' </summary>
        Public Property FileContent As Byte() Implements IProjectPackageReferenceFile.FileContent
            Get
                Return m_FileContent
            End Get
            Set(value As Byte())
                ' The flag is updated before the bytes are stored, so assigning Nothing clears it
                ' and assigning any array, even an empty one, sets it.
                Me.FileContentRetrieved = Not (value Is Nothing)
                m_FileContent = value
            End Set
        End Property

        ''' <summary>
        ''' Stores the array reference, shared rather than copied, without touching
        ''' m_FileContentRetrieved; callers that need the flag to match the content must set
        ''' FileContentRetrieved as well.
        ''' </summary>
        Public Sub SetFileContent(ByRef theFile() As Byte) Implements IProjectPackageReferenceFile.SetFileContent
            m_FileContent = theFile
        End Sub

        ''' <summary>
        ''' Can also be set directly, so it may disagree with FileContent; XmlSerializer writes it
        ''' as an element of its own rather than recomputing it.
        ''' </summary>
        Public Property FileContentRetrieved As Boolean Implements IProjectPackageReferenceFile.FileContentRetrieved
            Get
                Return m_FileContentRetrieved
            End Get
            Set(value As Boolean)
                m_FileContentRetrieved = value
            End Set
        End Property

        Public Property UploadedOn As DateTime Implements IProjectPackageReferenceFile.UploadedOn
            Get
                Return m_UploadedOn
            End Get
            Set(value As DateTime)
                m_UploadedOn = value
            End Set
        End Property

        Public Property UploadedBy As String Implements IProjectPackageReferenceFile.UploadedBy
            Get
                Return m_UploadedBy
            End Get
            Set(value As String)
                m_UploadedBy = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Same shape as ProjectPackageReferenceFile but without a package id or a retrieval flag, so
    ''' every property here, FileContent included, is a plain field accessor.
    ''' </summary>
    <Serializable()> _
    <ComVisible(True)> _
    <Guid("6E1F7AE9-8DBB-4A84-BA48-31A049AAE181")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ProgId("Dranoto_TMServer_Base.ProjectPackageTaskFile")> _
    <XmlRootAttribute(ElementName:="ProjectPackageTaskFile", Namespace:="http://www.tmvendor.example/schema/TMServer", IsNullable:=False)> _
    Public Class ProjectPackageTaskFile
        Implements IProjectPackageTaskFile

        'Task file unique id
        Protected m_FileID As Integer

        'Task file name
        Protected m_Name As String

        'File content type
        Protected m_ContentType As String

        'File size
        Protected m_Size As Long

        ''' <summary>
        ''' Raw bytes, serialized by XmlSerializer as base64; m_Size is stored separately and never
        ''' derived from this array.
        ''' </summary>
        Protected m_FileContent() As Byte

        'Date and time when the task file was created
        Protected m_UploadedOn As DateTime

        'User name that created the task file
        Protected m_UploadedBy As String

        Public Property FileID As Integer Implements IProjectPackageTaskFile.FileID
            Get
                Return m_FileID
            End Get
            Set(value As Integer)
                m_FileID = value
            End Set
        End Property

        Public Property Name As String Implements IProjectPackageTaskFile.Name
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property

        Public Property ContentType As String Implements IProjectPackageTaskFile.ContentType
            Get
                Return m_ContentType
            End Get
            Set(value As String)
                m_ContentType = value
            End Set
        End Property

        Public Property Size As Long Implements IProjectPackageTaskFile.Size
            Get
                Return m_Size
            End Get
            Set(value As Long)
                m_Size = value
            End Set
        End Property

        Public Property FileContent As Byte() Implements IProjectPackageTaskFile.FileContent
            Get
                Return m_FileContent
            End Get
            Set(value As Byte())
                m_FileContent = value
            End Set
        End Property

        ''' <summary>
        ''' Same effect as the FileContent setter: it keeps the caller's array reference, shared
        ''' rather than copied. The ByRef parameter is never reassigned.
        ''' </summary>
        Public Sub SetFileContent(ByRef theFile() As Byte) Implements IProjectPackageTaskFile.SetFileContent
            m_FileContent = theFile
        End Sub

        Public Property UploadedOn As DateTime Implements IProjectPackageTaskFile.UploadedOn
            Get
                Return m_UploadedOn
            End Get
            Set(value As DateTime)
                m_UploadedOn = value
            End Set
        End Property

        Public Property UploadedBy As String Implements IProjectPackageTaskFile.UploadedBy
            Get
                Return m_UploadedBy
            End Get
            Set(value As String)
                m_UploadedBy = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Package counterpart of ProjectResult: a ProjectPackageOperationResults flag value plus error
    ''' text, with ProxyId inherited from EngineResult and IsNullable:=True on the XML root.
    ''' </summary>
    <Serializable()> _
    <ComVisible(True)> _
    <Guid("B9383FEF-21FE-4855-84A1-251729202ABC")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ProgId("Dranoto_TMServer_Base.ProjectPackageResult")> _
    <XmlRootAttribute(ElementName:="ProjectPackageResult", IsNullable:=True, Namespace:="http://www.tmvendor.example/schema/TMServer")> _
    Public Class ProjectPackageResult
        Inherits EngineResult
        Implements IProjectPackageResult

        ''' <summary>
        ''' Empty rather than Nothing by default, for the same reason as in ProjectResult.
        ''' </summary>
        Protected m_ErrorDescription As String = ""

        Public Property ErrorDescription() As String Implements IProjectPackageResult.ErrorDescription
            Get
                Return m_ErrorDescription
            End Get

            Set(ByVal value As String)
                m_ErrorDescription = value
            End Set
        End Property

        ''' <summary>
        ''' Applies the same two-mask order as ProjectResult.IsSuccess to the package flags. For
        ''' example, TaskFileAdded Or DeleteReferenceFilesPermissionDenied gives True, Failure alone
        ''' gives False, and a value with bits in neither mask gives True.
        ''' </summary>
        Public Function IsSuccess() As Boolean Implements IProjectPackageResult.IsSuccess
            Dim PackageOR As ProjectPackageOperationResults
            Dim Res As Boolean = True

            PackageOR = Me.m_OperationResult And _
                (ProjectPackageOperationResults.PackageAdded Or _
                ProjectPackageOperationResults.PackageDeleted Or _
                ProjectPackageOperationResults.PackageUpdated Or _
                ProjectPackageOperationResults.TaskFileAdded Or _
                ProjectPackageOperationResults.TaskFileDeleted Or _
                ProjectPackageOperationResults.TaskFileUpdated Or _
                ProjectPackageOperationResults.ReferenceFilesAdded Or _
                ProjectPackageOperationResults.ReferenceFilesDeleted Or _
                ProjectPackageOperationResults.ReferenceFilesUpdated)
            If PackageOR <> ProjectPackageOperationResults.NoChanges Then
                Res = True
                Return Res
            End If

            PackageOR = Me.m_OperationResult And _
                (ProjectPackageOperationResults.AddPackagePermissionDenied Or _
                ProjectPackageOperationResults.DeletePackagePermissionDenied Or _
                ProjectPackageOperationResults.UpdatePackagePermissionDenied Or _
                ProjectPackageOperationResults.AddTaskFilePermissionDenied Or _
                ProjectPackageOperationResults.UpdateTaskFilePermissionDenied Or _
                ProjectPackageOperationResults.DeleteTaskFilePermissionDenied Or _
                ProjectPackageOperationResults.AddReferenceFilesPermissionDenied Or _
                ProjectPackageOperationResults.DeleteReferenceFilesPermissionDenied Or _
                ProjectPackageOperationResults.UpdateReferenceFilesPermissionDenied Or _
                ProjectPackageOperationResults.Failure)
            ' Unlike the project version, this branch does not return early; it only clears Res
            ' and falls through to the single Return below, which gives the same result.
            If PackageOR <> ProjectPackageOperationResults.NoChanges Then
                Res = False
            End If
            Return Res
        End Function

        ''' <summary>
        ''' Starts at NoChanges; the masks in IsSuccess apply to whatever value is stored here.
        ''' </summary>
        Protected m_OperationResult As ProjectPackageOperationResults = ProjectPackageOperationResults.NoChanges

        Public Property OperationResult() As ProjectPackageOperationResults Implements IProjectPackageResult.OperationResult
            Get
                Return m_OperationResult
            End Get

            Set(ByVal value As ProjectPackageOperationResults)
                m_OperationResult = value
            End Set
        End Property

        ''' <summary>
        ''' Equality is decided as in ProjectResult.Equals. Only objects of exactly type
        ''' ProjectPackageResult can match.
        ''' </summary>
        Public Overloads Overrides Function Equals(obj As Object) As Boolean
            Dim Other As ProjectPackageResult

            If obj Is Nothing Then
                Return False
            End If
            ' An exact type test, so a ProjectResult with identical fields never equals a
            ' ProjectPackageResult.
            If Not obj.GetType Is GetType(ProjectPackageResult) Then
                Return False
            End If
            Other = DirectCast(obj, ProjectPackageResult)

            If Other.OperationResult = Me.OperationResult AndAlso String.Equals(Other.ProxyId, Me.ProxyId) AndAlso _
               String.Equals(Other.ErrorDescription, Me.ErrorDescription) Then
                Return True
            Else
                Return False
            End If


        End Function

        ''' <summary>
        ''' Same XOR scheme as ProjectResult.GetHashCode, over the same three values that Equals
        ''' compares, with Nothing strings skipped.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim h As Integer

            h = Me.OperationResult.GetHashCode

            If Not Me.ProxyId Is Nothing Then _
               h = h Xor Me.ProxyId.GetHashCode()
            If Not Me.ErrorDescription Is Nothing Then _
                h = h Xor Me.ErrorDescription.GetHashCode()
            Return h
        End Function

        ''' <summary>
        ''' Flag text, a newline, then the description; an empty or Nothing description leaves the
        ''' trailing newline.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.OperationResult.ToString & Environment.NewLine & Me.ErrorDescription
        End Function
    End Class

    ''' <summary>
    ''' Per-language progress figures. Unlike the classes above, it has no COM or XML attributes,
    ''' and every value is stored as given with nothing derived from the others.
    ''' </summary>
    Public Class ProjectLanguageStatistics

        ''' <summary>
        ''' Created together with the object, so Total is not Nothing on a fresh instance; the
        ''' setter can still replace it with Nothing.
        ''' </summary>
        Private m_Total As New ProjectMatchTypeStatistics

        Public Property Total() As ProjectMatchTypeStatistics
            Get
                Return m_Total
            End Get
            Set(value As ProjectMatchTypeStatistics)
                m_Total = value
            End Set
        End Property

        ''' <summary>
        ''' No range check, and nothing here ties Progress to FinishedFiles and TotalFiles.
        ''' </summary>
        Private m_Progress As Integer

        Public Property Progress() As Integer
            Get
                Return m_Progress
            End Get
            Set(value As Integer)
                m_Progress = value
            End Set
        End Property

        Private m_FinishedFiles As Integer

        Public Property FinishedFiles() As Integer
            Get
                Return m_FinishedFiles
            End Get
            Set(value As Integer)
                m_FinishedFiles = value
            End Set
        End Property

        Private m_TotalFiles As Integer

        Public Property TotalFiles() As Integer
            Get
                Return m_TotalFiles
            End Get
            Set(value As Integer)
                m_TotalFiles = value
            End Set
        End Property

        ''' <summary>
        ''' Single allows fractional days; the value is stored as given, not computed here.
        ''' </summary>
        Private m_RemainingDays As Single

        Public Property RemainingDays() As Single
            Get
                Return m_RemainingDays
            End Get
            Set(value As Single)
                m_RemainingDays = value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' Word counts by state. The class does not check that the unmarked, pending and finished
    ''' counts add up to TotalWords.
    ''' </summary>
    Public Class ProjectMatchTypeStatistics

        Private m_UnmarkedWords As Integer

        Public Property UnmarkedWords() As Integer
            Get
                Return m_UnmarkedWords
            End Get
            Set(value As Integer)
                m_UnmarkedWords = value
            End Set
        End Property

        Private m_PendingWords As Integer

        Public Property PendingWords() As Integer
            Get
                Return m_PendingWords
            End Get
            Set(value As Integer)
                m_PendingWords = value
            End Set
        End Property

        Private m_FinishedWords As Integer

        Public Property FinishedWords() As Integer
            Get
                Return m_FinishedWords
            End Get
            Set(value As Integer)
                m_FinishedWords = value
            End Set
        End Property

        Private m_TotalWords As Integer

        Public Property TotalWords() As Integer
            Get
                Return m_TotalWords
            End Get
            Set(value As Integer)
                m_TotalWords = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Project-wide figures. EstimatedDate and RemainingDays are set independently, and nothing
    ''' keeps them consistent with each other or with Progress.
    ''' </summary>
    Public Class ProjectStatistics

        Private m_WordCount As Integer

        Public Property WordCount() As Integer
            Get
                Return m_WordCount
            End Get
            Set(value As Integer)
                m_WordCount = value
            End Set
        End Property

        Private m_Progress As Integer

        Public Property Progress() As Integer
            Get
                Return m_Progress
            End Get
            Set(value As Integer)
                m_Progress = value
            End Set
        End Property

        Private m_FinishedFiles As Integer

        Public Property FinishedFiles() As Integer
            Get
                Return m_FinishedFiles
            End Get
            Set(value As Integer)
                m_FinishedFiles = value
            End Set
        End Property

        Private m_TotalFiles As Integer

        Public Property TotalFiles() As Integer
            Get
                Return m_TotalFiles
            End Get
            Set(value As Integer)
                m_TotalFiles = value
            End Set
        End Property

        ''' <summary>
        ''' Date.MinValue until set.
        ''' </summary>
        Private m_EstimatedDate As DateTime

        Public Property EstimatedDate() As DateTime
            Get
                Return m_EstimatedDate
            End Get
            Set(value As DateTime)
                m_EstimatedDate = value
            End Set
        End Property

        Private m_RemainingDays As Single

        Public Property RemainingDays() As Single
            Get
                Return m_RemainingDays
            End Get
            Set(value As Single)
                m_RemainingDays = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Links a user id string to a project id with a notification flag, through plain accessors
    ''' with no checks.
    ''' </summary>
    Public Class ProjectManager

        Protected m_PrjID As Integer

        Public Property PrjID() As Integer
            Get
                Return m_PrjID
            End Get
            Set(value As Integer)
                m_PrjID = value
            End Set
        End Property

        Protected m_UserID As String
        Public Property UserID() As String
            Get
                Return m_UserID
            End Get
            Set(value As String)
                m_UserID = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to False, so a new instance has notifications off until this is set.
        ''' </summary>
        Protected m_EnableEmailNotifications As Boolean
        Public Property EnableEmailNotifications() As Boolean
            Get
                Return m_EnableEmailNotifications
            End Get
            Set(value As Boolean)
                m_EnableEmailNotifications = value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' Package header record, COM-visible and XML-serializable like the other package classes, with
    ''' plain accessors over its fields. Nothing here checks the ids against a project or language,
    ''' or links the close fields to one another.
    ''' </summary>
    <Serializable()> _
    <XmlRootAttribute(ElementName:="ProjectPackage", Namespace:="http://www.tmvendor.example/schema/TMServer", IsNullable:=False)> _
    <Guid("498908C8-CB53-494B-A2E4-B16BDC61FEA0")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ComVisible(True)> _
    <ProgId("Dranoto_TMServer_Base.ProjectPackage")> _
    Public Class ProjectPackage
        Implements IProjectPackage

        'Project unique id
        Protected m_PrjID As Integer
        'Package unique id
        Protected m_PackageID As Integer
        'Package title
        Protected m_PackageTitle As String
        'Language id
        Protected m_TgtLangID As Integer
        'Unique id of the task file linked to this package that corresponds to the translator work
        Protected m_InitialTaskFileID As Integer
        'Package creation date time
        Protected m_CreatedOn As DateTime
        'User name as whom the package was created
        Protected m_CreatedBy As String
        'Indicates that the package is closed
        Protected m_Closed As Boolean
        'Date and time when the package was closed
        Protected m_ClosedOn As DateTime
        'User name as whom the package was closed
        Protected m_ClosedBy As String

        Public Property PrjID As Integer Implements IProjectPackage.PrjID
            Get
                Return m_PrjID
            End Get
            Set(value As Integer)
                m_PrjID = value
            End Set
        End Property

        Public Property PackageID As Integer Implements IProjectPackage.PackageID
            Get
                Return m_PackageID
            End Get
            Set(value As Integer)
                m_PackageID = value
            End Set
        End Property

        Public Property PackageTitle As String Implements IProjectPackage.PackageTitle
            Get
                Return m_PackageTitle
            End Get
            Set(value As String)
                m_PackageTitle = value
            End Set
        End Property

        Public Property TgtLangID As Integer Implements IProjectPackage.TgtLangID
            Get
                Return m_TgtLangID
            End Get
            Set(value As Integer)
                m_TgtLangID = value
            End Set
        End Property

        ''' <summary>
        ''' A plain id, not checked against the TaskFile held by a ProjectPackageInfo.
        ''' </summary>
        Public Property InitialTaskFileID As Integer Implements IProjectPackage.InitialTaskFileID
            Get
                Return m_InitialTaskFileID
            End Get
            Set(value As Integer)
                m_InitialTaskFileID = value
            End Set
        End Property

        Public Property CreatedOn As Date Implements IProjectPackage.CreatedOn
            Get
                Return m_CreatedOn
            End Get
            Set(value As Date)
                m_CreatedOn = value
            End Set
        End Property

        Public Property CreatedBy As String Implements IProjectPackage.CreatedBy
            Get
                Return m_CreatedBy
            End Get
            Set(value As String)
                m_CreatedBy = value
            End Set
        End Property

        ''' <summary>
        ''' Closed, ClosedOn and ClosedBy are set separately: setting Closed does not stamp the date
        ''' or the user, and ClosedOn stays Date.MinValue until assigned.
        ''' </summary>
        Public Property Closed As Boolean Implements IProjectPackage.Closed
            Get
                Return m_Closed
            End Get
            Set(value As Boolean)
                m_Closed = value
            End Set
        End Property

        Public Property ClosedOn As Date Implements IProjectPackage.ClosedOn
            Get
                Return m_ClosedOn
            End Get
            Set(value As Date)
                m_ClosedOn = value
            End Set
        End Property

        Public Property ClosedBy As String Implements IProjectPackage.ClosedBy
            Get
                Return m_ClosedBy
            End Get
            Set(value As String)
                m_ClosedBy = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Plain holder for a comment and its creation stamp, with no serialization or COM attributes,
    ''' unlike ProjectPackage.
    ''' </summary>
    Public Class ProjectPackageTaskComment

        'Comment
        Protected m_Comment As String
        'Comment creation date and time
        Protected m_CreatedOn As DateTime
        'User name that created the comment
        Protected m_CreatedBy As String

        Public Property Comment As String
            Get
                Return m_Comment
            End Get
            Set(value As String)
                m_Comment = value
            End Set
        End Property

        Public Property CreatedOn As Date
            Get
                Return m_CreatedOn
            End Get
            Set(value As Date)
                m_CreatedOn = value
            End Set
        End Property

        Public Property CreatedBy As String
            Get
                Return m_CreatedBy
            End Get
            Set(value As String)
                m_CreatedBy = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Plain holder for a package task, with no COM or XML attributes. PrjID and PackageID are not
    ''' checked against any ProjectPackage.
    ''' </summary>
    Public Class ProjectPackageTask
        'Task unique id
        Protected m_TaskID As Integer
        'Project unique id
        Protected m_PrjID As Integer
        'Package id
        Protected m_PackageID As Integer
        'Task type
        Protected m_TaskType As TaskType
        'Due date for the task
        Protected m_DueDate As DateTime
        'Task status
        Protected m_TaskStatus As TaskStatus
        'User/group the task is assigned to
        Protected m_AssignedTo As String
        'The id of the task file that comes before this staged translation task
        Protected m_BeforeTaskFileID As Integer
        'The id of the task file that is the output of this staged translation task
        Protected m_AfterTaskFileID As Integer
        'Task creation date and time
        Protected m_CreatedOn As DateTime
        'The user name the task was created as
        Protected m_CreatedBy As String
        'Indicates that the task is closed
        Protected m_Closed As Boolean
        'Date and time when the task was closed
        Protected m_ClosedOn As DateTime
        'User name as whom the task was closed
        Protected m_ClosedBy As String

        Public Property TaskID As Integer
            Get
                Return m_TaskID
            End Get
            Set(value As Integer)
                m_TaskID = value
            End Set
        End Property
        Public Property PrjID As Integer
            Get
                Return m_PrjID
            End Get
            Set(value As Integer)
                m_PrjID = value
            End Set
        End Property

        Public Property PackageID As Integer
            Get
                Return m_PackageID
            End Get
            Set(value As Integer)
                m_PackageID = value
            End Set
        End Property

        Public Property TaskType As TaskType
            Get
                Return m_TaskType
            End Get
            Set(value As TaskType)
                m_TaskType = value
            End Set
        End Property

        ''' <summary>
        ''' Date.MinValue until set; it is not compared with CreatedOn.
        ''' </summary>
        Public Property DueDate As Date
            Get
                Return m_DueDate
            End Get
            Set(value As Date)
                m_DueDate = value
            End Set
        End Property

        Public Property TaskStatus As TaskStatus
            Get
                Return m_TaskStatus
            End Get
            Set(value As TaskStatus)
                m_TaskStatus = value
            End Set
        End Property

        Public Property AssignedTo As String
            Get
                Return m_AssignedTo
            End Get
            Set(value As String)
                m_AssignedTo = value
            End Set
        End Property

        ''' <summary>
        ''' BeforeTaskFileID and AfterTaskFileID are plain ids; nothing here checks that they refer
        ''' to existing task files or that they differ from each other.
        ''' </summary>
        Public Property BeforeTaskFileID As Integer
            Get
                Return m_BeforeTaskFileID
            End Get
            Set(value As Integer)
                m_BeforeTaskFileID = value
            End Set
        End Property

        Public Property AfterTaskFileID As Integer
            Get
                Return m_AfterTaskFileID
            End Get
            Set(value As Integer)
                m_AfterTaskFileID = value
            End Set
        End Property

        Public Property CreatedOn As Date
            Get
                Return m_CreatedOn
            End Get
            Set(value As Date)
                m_CreatedOn = value
            End Set
        End Property

        Public Property CreatedBy As String
            Get
                Return m_CreatedBy
            End Get
            Set(value As String)
                m_CreatedBy = value
            End Set
        End Property

        ''' <summary>
        ''' As in ProjectPackage, setting Closed does not fill in ClosedOn or ClosedBy.
        ''' </summary>
        Public Property Closed As Boolean
            Get
                Return m_Closed
            End Get
            Set(value As Boolean)
                m_Closed = value
            End Set
        End Property

        Public Property ClosedOn As Date
            Get
                Return m_ClosedOn
            End Get
            Set(value As Date)
                m_ClosedOn = value
            End Set
        End Property

        Public Property ClosedBy As String
            Get
                Return m_ClosedBy
            End Get
            Set(value As String)
                m_ClosedBy = value
            End Set
        End Property
    End Class

End Namespace
