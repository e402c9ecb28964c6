' Bit flags, exposed to COM, that report the outcome of a package operation; they combine with Or
' and are tested with And. Success bits use &H1 to &H100 and permission-denied bits start at
' &H200000, leaving the bits in between unused.
Option Strict On

Imports System.Runtime.InteropServices

Namespace Base

<Guid("57ED353C-5C58-4A24-A16A-3D396B27B13A")> _
<ComVisible(True), _
Flags()> _
Public Enum ProjectPackageOperationResults
    NoChanges = 0
    PackageAdded = &H1
    PackageDeleted = &H2
    PackageUpdated = &H4
    TaskFileAdded = &H8
    TaskFileDeleted = &H10
    TaskFileUpdated = &H20
    ReferenceFilesAdded = &H40
    ReferenceFilesDeleted = &H80
    ReferenceFilesUpdated = &H100
    AddPackagePermissionDenied = &H200000
    DeletePackagePermissionDenied = 2 * &H200000
    UpdatePackagePermissionDenied = 4 * &H200000
    AddTaskFilePermissionDenied = 8 * &H200000
    UpdateTaskFilePermissionDenied = 16 * &H200000
    DeleteTaskFilePermissionDenied = 32 * &H200000
    AddReferenceFilesPermissionDenied = 64 * &H200000
    DeleteReferenceFilesPermissionDenied = 128 * &H200000
    ''' <summary>
    ''' 256 * &amp;H200000 = &amp;H20000000, the highest permission-denied bit.
    ''' </summary>
    UpdateReferenceFilesPermissionDenied = 256 * &H200000
    ''' <summary>
    ''' -2147483648 is &amp;H80000000, the sign bit, so a result carrying Failure is negative.
    ''' </summary>
    Failure = -2147483648
End Enum


End Namespace
