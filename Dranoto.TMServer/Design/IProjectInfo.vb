Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

    ''' <summary>
    ''' A project together with its languages, files, sentences and translations; each of the four
    ''' sections has an array property, a Set method taking the array ByRef marked In, and its own
    ''' ProjectInfoActions value.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("D9A2DD2A-4569-4239-B63A-86A71E38979A")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IProjectInfo

        ''' <summary>
        ''' Project is typed as the concrete Project class with its own ProjectAction, while the
        ''' four sections use arrays of interfaces.
        ''' </summary>
        <DispId(1)> Property Project() As Project
        <DispId(2)> Property ProjectAction() As ProjectInfoActions
        <DispId(3)> Property Languages() As ILanguage()
        <DispId(4)> Sub SetLanguages(<[In]()> ByRef theLanguages() As ILanguage)
        <DispId(5)> Property LanguagesAction() As ProjectInfoActions
        <DispId(6)> Property Files() As IFile()
        <DispId(7)> Sub SetFiles(<[In]()> ByRef theFiles() As IFile)
        <DispId(8)> Property FilesAction() As ProjectInfoActions
        <DispId(9)> Property Sentences() As IProjectSentence()
        <DispId(10)> Sub SetSentences(<[In]()> ByRef theSentences() As IProjectSentence)
        <DispId(11)> Property SentencesAction() As ProjectInfoActions
        <DispId(12)> Property Translations() As IProjectSentenceTranslation()
        <DispId(13)> Sub SetTranslations(<[In]()> ByRef theTranslations() As IProjectSentenceTranslation)
        <DispId(14)> Property TranslationsAction() As ProjectInfoActions

    End Interface

End Namespace
