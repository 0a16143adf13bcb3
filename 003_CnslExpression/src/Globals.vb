' A shared invariant culture, so numbers parse and print the same everywhere.
Imports System.Globalization
Public Class Globals
    Public Shared us As CultureInfo = CultureInfo.InvariantCulture
End Class
