' Defines the hotel entity, which carries a geographic location, and the Entity Framework context
' that exposes it as Hoteis.
Imports System.Data.Entity
Imports System.Data.Entity.Spatial

Public Class Hotel
    Public Property HotelID() As Integer
    Public Property Nome() As String
    Public Property Cidade() As String
    Public Property Localizacao() As DbGeography
End Class

Public Class HotelContext
    Inherits DbContext
    Public Property Hoteis As DbSet(Of Hotel)
End Class
