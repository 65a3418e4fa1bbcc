''' <summary>
''' Holds a vehicle's VIN, year and mileage as unvalidated strings in a COM-visible class;
''' StartIntegration passes it through ToMellanixVehicle, which copies these three values into a
''' Mellanix.Core.Vehicle.
''' </summary>
<ComClass()>
Public Class Vehicle
    Private _vin As String

    Private _year As String

    Private _mileage As String

    Public Property year() As String
        Get
            Return _year
        End Get
        Set(ByVal value As String)
            _year = value
        End Set
    End Property

    Public Property vin() As String
        Get
            Return _vin
        End Get
        Set(ByVal value As String)
            _vin = value
        End Set
    End Property

    Public Property mileage() As String
        Get
            Return _mileage
        End Get
        Set(ByVal value As String)
            _mileage = value
        End Set
    End Property
End Class
