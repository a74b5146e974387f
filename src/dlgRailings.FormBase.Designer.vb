Partial Class dlgRailings
    Inherits System.Windows.Forms.Form

End Class
