''' <summary>
''' Property manager page of the add-in. SwAddin keeps a field of this type; no page is shown.
''' </summary>
Public Class UserPMPage
End Class
