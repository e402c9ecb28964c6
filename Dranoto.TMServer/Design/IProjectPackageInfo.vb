' Describes a requested change to a project package for COM clients. It carries the package, its
' task file and its reference files, each paired with a ProjectInfoActions value.
Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

	<ComVisible(True)> _
    <Guid("64CD60D5-0F9F-466B-8C64-A782777E1018")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
	Public Interface IProjectPackageInfo

		<DispId(1)> Property Package() As ProjectPackage
		<DispId(2)> Property PackageAction() As ProjectInfoActions

		<DispId(3)> Property TaskFile() As ProjectPackageTaskFile
		<DispId(4)> Property TaskFileAction() As ProjectInfoActions

        <DispId(5)> Property ReferenceFiles() As IProjectPackageReferenceFile()
        ''' <summary>
        ''' Takes the array as In only, so it is marshaled into the object and nothing is copied
        ''' back to the caller.
        ''' </summary>
        <DispId(6)> Sub SetReferenceFiles(<[In]()> ByRef theFiles() As IProjectPackageReferenceFile)
        <DispId(7)> Property ReferenceFilesAction() As ProjectInfoActions

    End Interface

End Namespace
