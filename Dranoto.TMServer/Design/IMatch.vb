Imports System.Runtime.InteropServices

Namespace Design

    ''' <summary>
    ''' What every kind of match offers. CompareTo comes from IComparable and orders by score.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("7C647817-EB6D-4118-8104-7B68FA9002E5")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IMatch
        Inherits IComparable

        <DispId(1)> Property PrjID() As Int32
        <DispId(2)> Property PrjFileID() As Int32
        <DispId(3)> Property SrcDateStamp() As DateTime
        <DispId(4)> Property TgtDateStamp() As DateTime
        <DispId(5)> Property IsGuaranteed() As Boolean
        <DispId(6)> Property IsDeleted() As Boolean
        <DispId(7)> Property IsRepaired() As Boolean
        <DispId(8)> Property IsFoundAsWholeMdbSentence() As Boolean

    End Interface

End Namespace
