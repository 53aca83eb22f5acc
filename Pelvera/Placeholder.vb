Namespace Global.Pelvera.Windows.Application.Logging
End Namespace
