Imports SELVEVEL.My.Resources
Imports dekodiUniversal.Functions
Imports dekodiUniversal



Partial Public Class PaymentRecord
End Class

''' <summary>
''' Handlers take no arguments and receive only the notification, no progress value.
''' </summary>
Public Delegate Sub ShowProgressEventHandler()
