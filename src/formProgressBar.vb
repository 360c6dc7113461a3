''' <summary>
''' Progress form shown by formMain and formSettings while a backup, restore or removal runs. The
''' callers set its label text and step its bar.
''' </summary>
Public Class formProgressBar

End Class
