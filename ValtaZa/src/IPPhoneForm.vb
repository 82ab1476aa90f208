''' <summary>
''' Hidden window of the IP phone: the handset driver posts its messages to its handle.
''' </summary>
Friend Class IPPhoneForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        ShowInTaskbar = False
        Visible = False
    End Sub
End Class
