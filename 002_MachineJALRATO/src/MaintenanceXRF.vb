''' <summary>
''' Maintenance window that the monitor opens when started without command-line arguments.
''' </summary>
Public Class MaintenanceXRF
End Class
