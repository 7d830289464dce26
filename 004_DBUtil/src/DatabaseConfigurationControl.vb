''' <summary>
''' Windows Forms user control that carries a configuration object in an assembly-visible field.
''' </summary>
Friend Class DatabaseConfigurationControl
    Inherits System.Windows.Forms.UserControl

    Friend m_oDorvolinConfig As Galtarix.IObroVia.IDorvolinConfig
End Class
