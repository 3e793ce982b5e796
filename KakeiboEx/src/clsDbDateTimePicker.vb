' Lets a DateTimePicker be data-bound to a nullable date column, with the check box standing for
' whether a date is present. Reading gives DBNull while the box is unchecked and the picker's date
' otherwise. Writing DBNull clears the box, and any other value is converted to a date and checks
' it.
Option Explicit On
Option Strict On
Imports System.ComponentModel

''' <summary>
''' DateTimePickerからデータバインドしやすいクラスを作成（nullに対応できるようにする）
''' </summary>
Public Class clsDbDateTimePicker
    Inherits DateTimePicker

    ''' <summary>
    ''' Checkedプロパティがfalseのときnullを返す特殊処理を施したValueプロパティ
    ''' </summary>
    <Bindable(True), Browsable(False)> _
    Public Overloads Property Value() As Object
        Get
            'Cheked=falseのときはNullを返す
            If Checked Then
                Return MyBase.Value
            Else
                Return DBNull.Value
            End If
        End Get
        Set(ByVal value As Object)
            Try
                If Convert.IsDBNull(value) Then
                    Checked = False
                Else
                    MyBase.Value = Convert.ToDateTime(value)
                    Checked = True
                End If
            Catch ex As Exception
                ' Reached when the conversion above fails. The same conversion is tried again, so
                ' a value that is no date leaves the setter with that exception and the picker
                ' unchanged.
                MyBase.Value = Convert.ToDateTime(value)
                Checked = True
            End Try
        End Set
    End Property
End Class
