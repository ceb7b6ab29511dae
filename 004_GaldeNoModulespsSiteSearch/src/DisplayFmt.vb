''' <summary>
''' The module's views, stored as the number in the ModuleView setting (Settings offers 1, 2 and 3).
''' </summary>
Public Enum DisplayFmt
    Administration = 1
    SearchControlOnly = 2
    SearchResultsOnly = 3
End Enum
