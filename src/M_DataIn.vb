Partial Class M_DataIn

End Class
