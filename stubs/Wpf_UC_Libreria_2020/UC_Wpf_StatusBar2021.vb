' Stand-in for the maker's library Wpf_UC_Libreria_2020: a plain status bar.
Public Class UC_Wpf_StatusBar2021
    Inherits Windows.Controls.Primitives.StatusBar
End Class
