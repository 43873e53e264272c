' Holds the Inventor application object that the add-in's other code reads.
Option Strict Off
Option Explicit On

Imports Inventor

Module Globals
	''' <summary>
	''' Set in Activate, then released and set to Nothing in Deactivate.
	''' </summary>
	Public g_inventorApplication As Application
End Module
