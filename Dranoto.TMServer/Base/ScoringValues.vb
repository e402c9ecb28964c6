Option Strict On
Option Explicit On
Imports System.Xml
Imports System.Xml.Serialization
Imports Dranoto.TMServer.Design
Imports System.Runtime.InteropServices


#If (Not DESKTOP) AndAlso (Not CFWIN) Then

Namespace Base

    ''' <summary>
    ''' The class that reflects the xml node in web.config file with values of variables used to score the scans of the tm engine.
    ''' </summary>
	<Serializable()> _
    <XmlRoot(ElementName:="ScoringValues", Namespace:="http://www.dranoto.com/schema/TMServer")> _
    <ProgId("Dranoto_TMServer_Base.ScoringValues")> _
    <ComVisible(True)> _
    <ClassInterface(ClassInterfaceType.None)> _
    <Guid("C9B72461-F8AD-4738-885C-9B0C1242AB9A")> _
    Public Class ScoringValues
        Implements IScoringValues

        ''' <summary>
        ''' Defaults used when the ScoringValues element in the configuration leaves a value out,
        ''' because XmlSerializer keeps field initializers for missing elements. The class is
        ''' visible to COM only through IScoringValues (ClassInterfaceType.None), under a fixed Guid
        ''' and ProgId. The match scores here are small fractions, from 0.0001 to 0.0205, while
        ''' WildcardScanMatchScore, AlternateLookupScore and AlternateLookupExactScore are 99, 99
        ''' and 100. Changing a default alters every scan whose configuration omits that element.
        ''' </summary>
        Protected m_CapitalizationMismatchPenalty As Double = 0.01
        ''' <summary>
        ''' These fields are Protected, so a derived class can assign them directly and bypass the
        ''' public setters. XmlSerializer writes and reads only the public properties below, never
        ''' these fields.
        ''' </summary>
        Protected m_CaseMatchScore As Double = 0.0009
        ''' <summary>
        ''' Defaults such as 0.0009 are stored as the nearest Double, not as exact decimals, so
        ''' comparing one with = against a value computed elsewhere can give False.
        ''' </summary>
        Protected m_ClientMatchScore As Double = 0.01
        ''' <summary>
        ''' WordWeight and TooDifferentPenalty both default to 1. That is ten times
        ''' EmbeddedCodeWeight at 0.1 and four times OuterCodeWeight at 0.25.
        ''' </summary>
        Protected m_WordWeight As Double = 1
        Protected m_TooDifferentPenalty As Double = 1
        Protected m_EmbeddedCodeMismatchPenalty As Double = 0.01
        Protected m_EmbeddedCodeWeight As Double = 0.1
        ''' <summary>
        ''' At 0.0205, FilenameMatchScore is the largest of the fractional defaults. It is a little
        ''' over twice ClientMatchScore at 0.01 and 20.5 times SubjectMatchScore at 0.001.
        ''' </summary>
        Protected m_FilenameMatchScore As Double = 0.0205
        ''' <summary>
        ''' NumberMismatchPenalty defaults to 0.2, twenty times the 0.01 shared by the
        ''' capitalization, embedded-code, punctuation and leading-or-trailing separator mismatch
        ''' penalties.
        ''' </summary>
        Protected m_NumberMismatchPenalty As Double = 0.2
        Protected m_OuterCodeWeight As Double = 0.25
        Protected m_PunctuationMismatchPenalty As Double = 0.01
        Protected m_PunctuationWeight As Double = 0.01
        ''' <summary>
        ''' The source and target sub-language defaults are 0.001 and 0.011, eleven times apart. The
        ''' NoLimit pair below is 0.001 and 0.0015, so the target default is the higher in both
        ''' pairs.
        ''' </summary>
        Protected m_SrcSubLangMatchScore As Double = 0.001
        Protected m_SubjectMatchScore As Double = 0.001
        Protected m_TgtSubLangMatchScore As Double = 0.011
        Protected m_LeadingOrTrailingSeparatorMismatchPenalty As Double = 0.01
        Protected m_NoLimitSrcSubLangMatchScore As Double = 0.001
        Protected m_NoLimitTgtSubLangMatchScore As Double = 0.0015
        Protected m_WildcardScanMatchScore As Double = 99
        ''' <summary>
        ''' TerminologyMatchScore, at 0.0001, is the smallest default, a tenth of SubjectMatchScore.
        ''' </summary>
        Protected m_TerminologyMatchScore As Double = 0.0001
        ''' <summary>
        ''' AlternateLookupExactScore defaults to exactly 1 more than this field, 100 against 99.
        ''' </summary>
        Protected m_AlternateLookupScore As Double = 99
        Protected m_AlternateLookupExactScore As Double = 100

		''' <summary>
		''' None of these setters range-check their value, so negative numbers, zero and NaN are all
		''' stored as given.
		''' </summary>
		Public Property CapitalizationMismatchPenalty() As Double Implements IScoringValues.CapitalizationMismatchPenalty
            Get
                ' Each getter returns the stored field as is, with no scaling or lookup. Callers
                ' read back exactly what the configuration or the last setter wrote.
                Return m_CapitalizationMismatchPenalty
            End Get
            Set(ByVal Value As Double)
                ' Each setter overwrites the field on this instance. Any code already holding a
                ' reference to the object sees the new value on its next read, with no
                ' notification.
                m_CapitalizationMismatchPenalty = Value
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer matches configuration elements by property name, not field name. Renaming
        ''' a property therefore leaves an existing element of the old name unread, and the field
        ''' keeps its default.
        ''' </summary>
        Public Property CaseMatchScore() As Double Implements IScoringValues.CaseMatchScore
            Get
                Return m_CaseMatchScore
            End Get
            Set(ByVal Value As Double)
                m_CaseMatchScore = Value
            End Set
        End Property

        Public Property ClientMatchScore() As Double Implements IScoringValues.ClientMatchScore
            Get
                Return m_ClientMatchScore
            End Get
            Set(ByVal Value As Double)
                m_ClientMatchScore = Value
            End Set
        End Property

        Public Property WordWeight() As Double Implements IScoringValues.WordWeight
            Get
                Return m_WordWeight
            End Get
            Set(ByVal Value As Double)
                m_WordWeight = Value
            End Set
        End Property

        Public Property TooDifferentPenalty() As Double Implements IScoringValues.TooDifferentPenalty
            Get
                Return m_TooDifferentPenalty
            End Get
            Set(ByVal Value As Double)
                m_TooDifferentPenalty = Value
            End Set
        End Property

        Public Property EmbeddedCodeMismatchPenalty() As Double Implements IScoringValues.EmbeddedCodeMismatchPenalty
            Get
                Return m_EmbeddedCodeMismatchPenalty
            End Get
            Set(ByVal Value As Double)
                m_EmbeddedCodeMismatchPenalty = Value
            End Set
        End Property

        ''' <summary>
        ''' EmbeddedCodeWeight defaults to ten times EmbeddedCodeMismatchPenalty, 0.1 against 0.01.
        ''' The two are separate fields, so setting one leaves the other unchanged.
        ''' </summary>
        Public Property EmbeddedCodeWeight() As Double Implements IScoringValues.EmbeddedCodeWeight
            Get
                Return m_EmbeddedCodeWeight
            End Get
            Set(ByVal Value As Double)
				m_EmbeddedCodeWeight = Value
			End Set
		End Property

        Public Property FilenameMatchScore() As Double Implements IScoringValues.FilenameMatchScore
            Get
                Return m_FilenameMatchScore
            End Get
            Set(ByVal Value As Double)
                m_FilenameMatchScore = Value
            End Set
        End Property

        Public Property NumberMismatchPenalty() As Double Implements IScoringValues.NumberMismatchPenalty
            Get
                Return m_NumberMismatchPenalty
            End Get
            Set(ByVal Value As Double)
                m_NumberMismatchPenalty = Value
            End Set
        End Property

        ''' <summary>
        ''' OuterCodeWeight defaults to 0.25, which is 2.5 times EmbeddedCodeWeight.
        ''' </summary>
        Public Property OuterCodeWeight() As Double Implements IScoringValues.OuterCodeWeight
            Get
                Return m_OuterCodeWeight
            End Get
            Set(ByVal Value As Double)
                m_OuterCodeWeight = Value
            End Set
        End Property

        Public Property PunctuationMismatchPenalty() As Double Implements IScoringValues.PunctuationMismatchPenalty
            Get
                Return m_PunctuationMismatchPenalty
            End Get
            Set(ByVal Value As Double)
                m_PunctuationMismatchPenalty = Value
            End Set
        End Property

        ''' <summary>
        ''' PunctuationWeight and PunctuationMismatchPenalty both default to 0.01 but are stored
        ''' apart. A configuration that sets only one leaves the other at 0.01.
        ''' </summary>
        Public Property PunctuationWeight() As Double Implements IScoringValues.PunctuationWeight
            Get
                Return m_PunctuationWeight
            End Get
            Set(ByVal Value As Double)
                m_PunctuationWeight = Value
            End Set
        End Property

        Public Property SrcSubLangMatchScore() As Double Implements IScoringValues.SrcSubLangMatchScore
            Get
                Return m_SrcSubLangMatchScore
            End Get
            Set(ByVal Value As Double)
                m_SrcSubLangMatchScore = Value
            End Set
        End Property

        Public Property SubjectMatchScore() As Double Implements IScoringValues.SubjectMatchScore
            Get
                Return m_SubjectMatchScore
            End Get
            Set(ByVal Value As Double)
                m_SubjectMatchScore = Value
            End Set
        End Property

        Public Property TgtSubLangMatchScore() As Double Implements IScoringValues.TgtSubLangMatchScore
            Get
                Return m_TgtSubLangMatchScore
            End Get
            Set(ByVal Value As Double)
                m_TgtSubLangMatchScore = Value
            End Set
        End Property

        ''' <summary>
        ''' This penalty shares its 0.01 default with the punctuation and capitalization mismatch
        ''' penalties, yet each has its own field and setter.
        ''' </summary>
        Public Property LeadingOrTrailingSeparatorMismatchPenalty() As Double Implements IScoringValues.LeadingOrTrailingSeparatorMismatchPenalty
            Get
                Return m_LeadingOrTrailingSeparatorMismatchPenalty
            End Get
            Set(ByVal Value As Double)
                m_LeadingOrTrailingSeparatorMismatchPenalty = Value
            End Set
        End Property

        ''' <summary>
        ''' The NoLimit scores are independent of SrcSubLangMatchScore and TgtSubLangMatchScore.
        ''' Setting either pair changes nothing in the other pair.
        ''' </summary>
        Public Property NoLimitSrcSubLangMatchScore() As Double Implements IScoringValues.NoLimitSrcSubLangMatchScore
            Get
                Return m_NoLimitSrcSubLangMatchScore
            End Get
            Set(ByVal Value As Double)
                m_NoLimitSrcSubLangMatchScore = Value
            End Set
        End Property

        Public Property NoLimitTgtSubLangMatchScore() As Double Implements IScoringValues.NoLimitTgtSubLangMatchScore
            Get
                Return m_NoLimitTgtSubLangMatchScore
            End Get
            Set(ByVal Value As Double)
                m_NoLimitTgtSubLangMatchScore = Value
            End Set
        End Property

        ''' <summary>
        ''' WildcardScanMatchScore is read and written like the fractional values. Nothing ties it
        ''' to AlternateLookupScore, although both default to 99.
        ''' </summary>
        Public Property WildcardScanMatchScore() As Double Implements IScoringValues.WildcardScanMatchScore
            Get
                Return m_WildcardScanMatchScore
            End Get
            Set(ByVal Value As Double)
                m_WildcardScanMatchScore = Value
            End Set
        End Property

        Public Property TerminologyMatchScore() As Double Implements IScoringValues.TerminologyMatchScore
            Get
                Return m_TerminologyMatchScore
            End Get
            Set(ByVal Value As Double)
                m_TerminologyMatchScore = Value
            End Set
        End Property

        Public Property AlternateLookupScore() As Double Implements IScoringValues.AlternateLookupScore
            Get
                Return m_AlternateLookupScore
            End Get
            Set(ByVal Value As Double)
                m_AlternateLookupScore = Value
            End Set
        End Property

        Public Property AlternateLookupExactScore() As Double Implements IScoringValues.AlternateLookupExactScore
            Get
                Return m_AlternateLookupExactScore
            End Get
            Set(ByVal Value As Double)
                ' No setter checks one value against another. AlternateLookupExactScore can be set
                ' below AlternateLookupScore, reversing their default order of 100 over 99.
                m_AlternateLookupExactScore = Value
            End Set
        End Property


        ''' <summary>
        ''' Creates a new instance of the ScoringValues class.
        ''' </summary>
        Sub New()
        End Sub


    End Class

End Namespace
#End If
