''' <summary>
''' Adds only a public parameterless constructor to _ScheduleChangeBase.
''' </summary>
Public Class CarrierPickupScheduleRecord
    Inherits _ScheduleChangeBase
    Public Sub New()
    End Sub
End Class
