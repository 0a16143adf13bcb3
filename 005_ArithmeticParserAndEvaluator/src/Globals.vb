' Supplies the invariant culture used to parse numbers such as "2.5".
Imports System.Globalization

Public Module Globals
	Friend us As CultureInfo = CultureInfo.InvariantCulture
End Module
