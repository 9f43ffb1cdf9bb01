''' <summary>
''' Shown modeless while the parcels are extracted: the caller sets ProgressBar.Value from 0 to 5 and
''' the text of txtCurrentOperation at each step.
''' </summary>
Public Class ProgressMeter
End Class
