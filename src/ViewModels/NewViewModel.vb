' Declares an empty class that satisfies INewViewModel with no members.
Namespace ViewModels
    Public Class NewViewModel
        Implements INewViewModel

    End Class
End Namespace
