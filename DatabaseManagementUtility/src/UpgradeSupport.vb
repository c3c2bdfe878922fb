' Holds one shared SystemUtility.CRegistry instance that any code in this assembly can use.
Option Strict Off
Option Explicit On
Module UpgradeSupport
	Friend SystemUtilityCRegistry_definst As New SystemUtility.CRegistry
End Module
