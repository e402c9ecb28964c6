' Represents a language by a numeric language ID and serializes it to XML under the Language root.
' The ID keeps the primary language in its low 10 bits and the sublanguage above them. Shared
' functions split and build these IDs and read number formatting for an ID from the .NET culture
' data. If the exact culture cannot be created, they fall back to the neutral sublanguage and then
' the default sublanguage of the same primary language. Instance methods and read-only properties
' pass the object's own LangID to these shared functions, so the logic lives in one place.
' Equality and hashing use LangID, DisplayName and NativeName.
Imports System.Xml.Serialization
Imports Dranoto.TMServer.Design
Namespace Base
<System.Serializable()> _
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ProgId("Dranoto_TMServer_Base.Language")> _
<System.Runtime.InteropServices.Guid("00367EB4-C899-4bdc-8E20-687F5020ECAC")> _
<XmlRootAttribute(ElementName:="Language", Namespace:="http://www.dranoto.com/schema/TMServer")> _
Public Class Language
    Implements ILanguage


#Region "Fields"
    ''' <summary>
    ''' Multiplier that moves the sublanguage above the 10-bit primary field, since 1024 is 2^10;
    ''' dividing by it recovers the sublanguage.
    ''' </summary>
    Private Const c_SubLangIDBits As Integer = 1024
    ''' <summary>
    ''' Packed language ID, 0 until set; the setter below accepts any Int32 without checking it.
    ''' </summary>
    Protected m_LangID As Integer
    ''' <summary>
    ''' Both names start as empty strings rather than Nothing, but the setters accept Nothing, and
    ''' Equals and GetHashCode allow for that.
    ''' </summary>
    Protected m_DisplayName As String = ""
    Protected m_NativeName As String = ""
#End Region

#Region "Properties"
    <XmlElement(ElementName:="LangID")> _
    Public Property LangID() As Int32 Implements ILanguage.LangID
        Get
            Return Me.m_LangID
        End Get
        Set(ByVal Value As Int32)
            Me.m_LangID = Value
        End Set
    End Property
    ''' <summary>
    ''' Computed from culture data on every read by building a new CultureInfo, so XmlIgnore keeps
    ''' it out of the serialized form.
    ''' </summary>
    <XmlIgnore()> _
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public ReadOnly Property NumberDecimalSeparator() As String
        Get
            Return Me.GetNumberDecimalSeparator(Me.LangID)
        End Get
    End Property
    <XmlIgnore()> _
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public ReadOnly Property NumberGroupSeparator() As String
        Get
            Return Me.GetNumberGroupSeparator(Me.LangID)
        End Get
    End Property
    ''' <summary>
    ''' Returns the NumberGroupSizes array of the resolved culture's NumberFormatInfo.
    ''' </summary>
    <XmlIgnore()> _
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public ReadOnly Property NumberGroupSizes() As Int32()
        Get
            Return Me.GetNumberGroupSizes(Me.LangID)
        End Get
    End Property
    ''' <summary>
    ''' Serialized as lower-camel displayName, unlike the LangID element above.
    ''' </summary>
    <XmlElement(ElementName:="displayName")> _
    Public Property DisplayName() As String Implements ILanguage.DisplayName
        Get
            Return Me.m_DisplayName
        End Get
        Set(ByVal Value As String)
            Me.m_DisplayName = Value
        End Set
    End Property
    <XmlElement(ElementName:="nativeName")> _
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Property NativeName() As String
        Get
            Return Me.m_NativeName
        End Get
        Set(ByVal Value As String)
            Me.m_NativeName = Value
        End Set
    End Property
#End Region

#Region "Shared methods"
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function MakeLangID(ByVal PrimaryLang As PrimaryLangID, ByVal SubLang As SubLangID) As Integer
        ' Shifts the sublanguage left by multiplying it by 1024, then ORs in the primary language;
        ' for example sublanguage 1 and primary 9 give 1024 Or 9 = 1033. Unlike the Integer
        ' overload, this one does no range check, and a primary value above &H3FF would overlap
        ' the sublanguage bits.
        Return (CType(SubLang, Int16) * c_SubLangIDBits) Or CType(PrimaryLang, Int16)
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function MakeLangID(ByVal PrimaryLangID As Integer, ByVal SubLangID As Integer) As Integer
        Dim LangID As Integer

        ' Only 6 bits are allowed for the sublanguage, so the largest result, 63 * 1024 Or 1023 =
        ' 65535, still fits in 16 bits; the primary value is not checked.
        If SubLangID < 0 OrElse SubLangID > 63 Then
            Throw New System.ArgumentOutOfRangeException("SubLangID", String.Format(System.Globalization.CultureInfo.InvariantCulture, My.Resources.Exceptions.InvalidSubLang, SubLangID))
        End If

        ' Example: SubLangID 2 and PrimaryLangID 7 give 2048 Or 7 = 2055.
        LangID = (SubLangID * c_SubLangIDBits) Or PrimaryLangID
        Return LangID
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function GetPrimaryLangID(ByVal LangID As Integer) As PrimaryLangID
        Dim iPrimaryLangID As Short
        ' Masking with &H3FF keeps the low 10 bits; for example 1033 And &H3FF = 9. The result is
        ' cast to the enum even when no member has that value.
        iPrimaryLangID = CShort(LangID And &H3FF)
        Return CType(iPrimaryLangID, PrimaryLangID)
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function LangIDFromLcid(ByVal Lcid As Integer) As Integer
        ' Keeps only the low 16 bits of an LCID and drops anything above them; for example &H10407
        ' And &HFFFF = &H0407.
        Return (Lcid And &HFFFF)
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function GetSubLangID(ByVal LangID As Integer) As SubLangID
        Dim iSubLangID As Integer
        ' Integer division by 1024 discards the primary bits; for example 1033 \ 1024 = 1. Bits
        ' above 16 are not masked, and CShort throws OverflowException once the quotient leaves
        ' the Int16 range.
        iSubLangID = LangID \ c_SubLangIDBits
        Return CType(CShort(iSubLangID), SubLangID)
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function GetNumberGroupSeparator(ByVal LangID As Int32) As String
        Return Language.GetNumberFormatInfo(LangID).NumberGroupSeparator
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function GetNumberDecimalSeparator(ByVal LangID As Int32) As String
        Return Language.GetNumberFormatInfo(LangID).NumberDecimalSeparator
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Protected Shared Function GetNumberFormatInfo(ByVal LangID As Int32) As System.Globalization.NumberFormatInfo
        Dim Result As System.Globalization.NumberFormatInfo

        Try
            ' Passing False as useUserOverride takes the culture's stock number format instead of
            ' the current user's customized settings.
            Result = New System.Globalization.CultureInfo(LangID, False).NumberFormat
        Catch Ex As Exception
            ' Only ArgumentException and NotSupportedException, which CultureInfo raises for an ID
            ' it cannot build, lead to a fallback; any other exception is thrown again.
            If TypeOf Ex Is ArgumentException OrElse TypeOf Ex Is NotSupportedException Then
                Try
                    ' Second attempt keeps the primary language and swaps in the neutral
                    ' sublanguage, using the enum overload of MakeLangID.
                    Result = New System.Globalization.CultureInfo(Language.MakeLangID(GetPrimaryLangID(LangID), SubLangID.Neutral), False).NumberFormat
                Catch Ex2 As Exception
                    If TypeOf Ex2 Is ArgumentException OrElse TypeOf Ex2 Is NotSupportedException Then
                        ' Last attempt uses the default sublanguage. Nothing catches a failure
                        ' here, so it reaches the caller.
                        Result = New System.Globalization.CultureInfo(Language.MakeLangID(GetPrimaryLangID(LangID), SubLangID.Default), False).NumberFormat
                    Else
                        Throw Ex2
                    End If
                End Try
            Else
                Throw Ex
            End If
        End Try

        Return Result
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function GetNumberGroupSizes(ByVal LangID As Int32) As Int32()
        Return Language.GetNumberFormatInfo(LangID).NumberGroupSizes
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function StartsWithDecimalSeparator(ByVal Value As String, ByVal LangID As Int32) As Boolean
        Dim Separator, Separator2 As String
        Separator = ""
        Separator2 = ""
        Dim Result As Boolean = False

        Separator = Language.GetNumberDecimalSeparator(LangID)
        ' When the separator's first character is code 160, the no-break space, a plain space is
        ' also accepted. AscW takes only the first character.
        If AscW(Separator) = 160 Then
            Separator2 = " "
        End If
        ' AndAlso binds tighter than OrElse. The length test stops an empty Separator2 from
        ' matching, because Left(Value, 0) returns "" and "" would equal it for any Value. A
        ' Nothing Value is treated as an empty string by Left and Len.
        If Left(Value, Len(Separator)) = Separator OrElse Left(Value, Len(Separator2)) = Separator2 AndAlso Len(Separator2) > 0 Then
            Result = True
        End If
        Return Result
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function MinCharsPerWord(ByVal LangID As Int32) As Integer
        ' Defaults to 3 characters. It drops to 1 for Chinese, Japanese, Korean and Vietnamese
        ' primary languages, whatever the sublanguage.
        Dim Result As Integer = 3
        Dim PrimaryLang As Base.PrimaryLangID

        PrimaryLang = Language.GetPrimaryLangID(LangID)

        Select Case PrimaryLang
            Case PrimaryLangID.Chinese, PrimaryLangID.Japanese, PrimaryLangID.Korean, PrimaryLangID.Vietnamese
                Result = 1
        End Select

        Return Result
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function StartsWithThousandSeparator(ByVal Value As String, ByVal LangID As Int32) As Boolean
        Dim Separator, Separator2 As String
        Separator = ""
        Separator2 = ""
        Dim Result As Boolean = False

        Separator = Language.GetNumberGroupSeparator(LangID)
        If AscW(Separator) = 160 Then
            Separator2 = " "
        End If
        ' Here the space alternative takes as many leading characters as the group separator has.
        ' It therefore matches only when that prefix is exactly the single space.
        If Left(Value, Len(Separator)) = Separator OrElse Left(Value, Len(Separator)) = Separator2 AndAlso Len(Separator2) > 0 Then
            Result = True
        End If
        Return Result
    End Function
#End Region

#Region "Methods"
    ''' <summary>
    ''' Each instance method forwards to the shared function of the same name with this object's
    ''' LangID.
    ''' </summary>
    Public Function GetPrimaryLangID() As PrimaryLangID Implements ILanguage.GetPrimaryLangID
        Return GetPrimaryLangID(Me.LangID)
    End Function

    Public Function GetSubLangID() As SubLangID Implements ILanguage.GetSubLangID
        Return GetSubLangID(Me.LangID)
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Function StartsWithDecimalSeparator(ByVal Value As String) As Boolean
        Return Language.StartsWithDecimalSeparator(Value, Me.LangID)
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Function MinCharsPerWord() As Integer
        Return Language.MinCharsPerWord(Me.LangID)
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Function StartsWithThousandSeparator(ByVal Value As String) As Boolean
        Return Language.StartsWithThousandSeparator(Value, Me.LangID)
    End Function
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Each constructor chains to the parameterless one, so the names keep their "" defaults unless
    ''' a value is passed in.
    ''' </summary>
    Public Sub New(ByVal NewLangID As Int32)
        MyClass.New()
        Me.LangID = NewLangID
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal NewLangID As Int32, ByVal NewDisplayName As String)
        MyClass.New()
        Me.LangID = NewLangID
        Me.DisplayName = NewDisplayName
    End Sub

    Public Sub New(ByVal NewLangID As Int32, ByVal NewDisplayName As String, ByVal NewNativeName As String)
        MyClass.New()
        Me.LangID = NewLangID
        Me.DisplayName = NewDisplayName
        Me.NativeName = NewNativeName
    End Sub
#End Region

#Region "Overrides"
    Public Overrides Function ToString() As String
        ' Returns only the ID in invariant digits, such as "1033", and leaves out both names.
        Return LangID.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' XORs the hashes of the three fields that Equals compares, skipping names that are
        ' Nothing, so equal objects hash alike. Two equal name strings cancel each other, leaving
        ' just the LangID hash.
        Dim HashCode As Integer = Me.LangID.GetHashCode()
        If Not Me.NativeName Is Nothing Then
            HashCode = HashCode Xor Me.NativeName.GetHashCode()
        End If
        If Not Me.DisplayName Is Nothing Then
            HashCode = HashCode Xor Me.DisplayName.GetHashCode()
        End If
        Return HashCode
    End Function

    ''' <summary>
    ''' LangID, NativeName and DisplayName must match, and only for objects whose exact type is
    ''' Language, so a subclass instance never compares equal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim Lang As Language
        Dim Result As Boolean

        If Not obj Is Nothing AndAlso obj.GetType() Is GetType(Language) Then
            Lang = DirectCast(obj, Language)
            ' The shared String.Equals treats two Nothing values as equal, but Nothing and "" as
            ' different.
            If Lang.LangID = Me.LangID AndAlso String.Equals(Lang.NativeName, Me.NativeName) AndAlso _
               String.Equals(Lang.DisplayName, Me.DisplayName) Then
                Result = True
            End If
        End If

        Return Result
    End Function

#End Region

End Class
End Namespace
