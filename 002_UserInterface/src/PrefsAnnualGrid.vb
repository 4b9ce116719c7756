' Subclass of AnnualViewerGrid that adds no members, so behaves identically.
Option Explicit On
Option Strict On

Public Class PrefsAnnualGrid
    Inherits AnnualViewerGrid
End Class
