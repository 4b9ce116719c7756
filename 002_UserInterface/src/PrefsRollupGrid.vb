' Subclass of RollupViewerGrid that adds no members, so behaves identically.
Option Explicit On
Option Strict On

Public Class PrefsRollupGrid
    Inherits RollupViewerGrid
End Class
