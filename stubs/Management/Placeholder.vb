Namespace Global.Pelvera.Windows.Management
End Namespace
