Imports CrystalDecisions.CrystalReports.Engine
Imports System.Windows.Forms
Imports CrystalDecisions.Shared

''' <summary>
''' Pairs a Crystal Reports parameter field with up to two Windows Forms controls; each part can be
''' replaced after construction through its property.
''' </summary>
Public Class ParameterControl

    Private _pField As ParameterField
    Private _control As Control
    ''' <summary>
    ''' Stays Nothing unless the three-argument constructor is used, so callers must check it before
    ''' use.
    ''' </summary>
    Private _control2 As Control

    Public Sub New(ByVal p As ParameterField, ByVal c As Control)
        _pField = p
        _control = c
    End Sub

    ''' <summary>
    ''' Chains to the two-argument constructor to set the field and first control, then stores the
    ''' second.
    ''' </summary>
    Public Sub New(ByVal p As ParameterField, ByVal c As Control, ByVal c2 As Control)
        Me.New(p, c)
        _control2 = c2
    End Sub


    Public Property ParameterField() As ParameterField
        Get
            Return _pField
        End Get
        Set(ByVal value As ParameterField)
            _pField = value
        End Set
    End Property

    Public Property Control() As Control
        Get
            Return _control
        End Get
        Set(ByVal value As Control)
            _control = value
        End Set
    End Property

    Public Property Control2() As Control
        Get
            Return _control2
        End Get
        Set(ByVal value As Control)
            _control2 = value
        End Set
    End Property
End Class
