' Keeps one CoordPair instance, created with the module, for shared use.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Module UpgradeSupport
	
	Friend CoordPair_definst As New CoordPair
	
End Module
