''' <summary>
''' Lists the fields of the extracted parcels in clbFields; the caller reads the checked ones after
''' btnExport ends the dialog.
''' </summary>
Public Class FieldSelection
End Class
