' Holds shared numeric and string constants used as unit labels, file-dialog filters and INI
' names, plus two public string globals and a decimal-separator property. The gsDecimal property
' fills itself from the current culture when it is blank, so callers can override the separator or
' clear it to fall back to the culture value.
Option Strict Off
Option Explicit On
Module SWSystemDef
	
	'****************************************************************************
	
	' Module Name: SWSystemDef
	
	' Description: This module defines all constants used in the Suite.
	
	'****************************************************************************
	'Global constants
	Public Const gd1000 As Double = 1000.0#
	Public Const gd100 As Double = 100.0#
	Public Const gd10 As Double = 10.0#
	Public Const gd1 As Double = 1.0#
	Public Const gd0 As Double = 0#
	Public Const gi1000 As Integer = 1000
	Public Const gi100 As Integer = 100
	Public Const gi10 As Integer = 10
	Public Const gi1 As Integer = 1
	Public Const gi0 As Integer = 0
	
	Public Const gsDBD As String = "dBd"
	Public Const gsDBI As String = "dBi"
	Public Const gsREL As String = "REL"
	Public Const gsKm As String = "km"
	Public Const gsMi As String = "mi"
	Public Const gsNm As String = "nm"
	Public Const gsM As String = "m"
	Public Const gsFt As String = "ft"
	Public Const gsIN As String = "in"
	Public Const gsCM As String = "cm"
	Public Const gsMM As String = "mm"
	Public Const gsW As String = "W"
	Public Const gsmW As String = "mW"
	Public Const gskW As String = "kW"
	Public Const gsDBW As String = "dBW"
	Public Const gsDBK As String = "dBk"
	Public Const gsDBM As String = "dBm"
	Public Const gsComma As String = ","
	Public Const gsDot As String = "."
	Public Const gsDotDBF As String = ".DBF"
	Public Const gsDotINI As String = ".INI"
	Public Const gsEmpty As String = ""
	Public Const gsFileMapCalibrationINI As String = "MapCalibration.INI"
	''' <summary>
	''' Each filter is "description|pattern", the form WinForms file dialogs take; two filters can
	''' be chained with gsPipe1.
	''' </summary>
	Public Const gsFileFilterALL As String = "ALL Files (*.*)|*.*"
	Public Const gsFileFilterBNA As String = "BNA Files (*.BNA)|*.BNA"
	Public Const gsFileFilterGRD As String = "Grid Files (*.GRD)|*.GRD"
	Public Const gsFileFilterINI As String = "INI Files (*.INI)|*.INI"
	Public Const gsFileFilterSHP As String = "Shape Files (.SHP)|*.SHP"
	Public Const gsFoxPro26 As String = "FoxPro 2.6"
	Public Const gsLN As String = "LN"
	Public Const gsLT As String = "LT"
	Public Const gsINISecCONFIG As String = "CONFIG"
	Public Const gsNAD27 As String = "NAD 27"
	Public Const gsNAD83 As String = "NAD 83"
	Public Const gsNADNone As String = "No Adjustment"
	Public Const gsNO As String = "NO"
	Public Const gsPipe1 As String = "|"
	Public Const gsSpace1 As String = " "
	Public Const gsUnderscore As String = "_"
	Public Const gsYES As String = "YES"
	Public Const gsZero1 As String = "0"
	''' <summary>
	''' Two line breaks in a row, so text after it starts after one blank line.
	''' </summary>
	Public Const vbCrLf2 As String = vbCrLf & vbCrLf
	
	'****************************************************************************
	
	' Module Name: SWSystemDef
	
	' Description: This module defines all variables used in the Suite.  It
	'  also defines the UDTs.
	
	'****************************************************************************
	'Global variables
	
	Public gsSysLatDft As String
	Public gsSysLonDft As String
	
	Private m_iniFile As String
	
	''' <summary>
	''' Backing store for gsDecimal; it stays empty until the first Get or an explicit Set.
	''' </summary>
	Private m_sDecimal As String
	
	Public Property gsDecimal() As String
		Get
			' A Nothing, empty or all-space value counts as unset, so assigning a blank makes the
			' next Get read the culture again.
			If Len(Trim(m_sDecimal)) <= 0 Then
				' Uses the current thread's culture, so the result can be "." under one culture
				' and "," under another. The value is cached, so later culture changes are not
				' seen until the field is blanked.
				m_sDecimal = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
			End If
			gsDecimal = m_sDecimal
		End Get
		Set(ByVal Value As String)
			' Stored as given, untrimmed; any non-blank value overrides the culture separator.
			m_sDecimal = Value
		End Set
	End Property
End Module
