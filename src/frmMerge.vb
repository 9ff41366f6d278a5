''' <summary>
''' Lists the files to merge in time order with the date each one starts from; the Merged
''' extraction fills and reads dgMerge.
''' </summary>
Public Class frmMerge
End Class
