' Adds this program's version stamp and log file path to the inherited shared configuration.
Imports Zenvitor.CommUtilities

Public Class Config
    Inherits Zenvitor.CommUtilities.Config

    'version
    Public Const Version As String = "20170223"

    Public Shared ReadOnly Property LogFile As String
        Get
            Return IO.Path.Combine(UserAppLogDir, "Zenvitor.CDRipper.log")
        End Get
    End Property

End Class
