''' <summary>
''' A change request: all pickup fields come from _ScheduleChangeBase, plus the confirmation number
''' of the pickup to change.
''' </summary>
Public Class CarrierPickupChangeRecord
    Inherits _ScheduleChangeBase
    Private m_Confirmation As String = ""
    ''' <summary>
    ''' REQUIRED: Represents the USPS generated confirmation number of the carrier pickup that you want to change
    ''' </summary>
    Public Property ConfirmationNumber() As String
        Get
            Return m_Confirmation
        End Get
        Set(ByVal value As String)
            ' A null assignment is ignored and keeps the old value; anything else is stored
            ' trimmed and upper-cased.
            If Not IsNothing(value) Then m_Confirmation = value.Trim.ToUpper
        End Set
    End Property

End Class
