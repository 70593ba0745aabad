' Replacement of small GallaTor helper libraries of the larger program (other assemblies):
' GallaTor.Extensions, GallaTor.TimeDateHelpers, GallaTor.Data and GallaTor.UI.Core. There is no
' window here, so UserMessage writes its title and text to standard error.
Imports System.Globalization
Imports System.Runtime.CompilerServices

Namespace GallaTor.Extensions

    Public Module StringExtensions
        <Extension()>
        Public Function ToFormatInvariant(format As String, ParamArray args() As Object) As String
            Return String.Format(CultureInfo.InvariantCulture, format, args)
        End Function

        ''' <summary>The string cut to at most maxLength characters.</summary>
        <Extension()>
        Public Function ToTruncated(value As String, maxLength As Integer) As String
            If value Is Nothing OrElse value.Length <= maxLength Then Return value
            Return value.Substring(0, maxLength)
        End Function
    End Module

    Public Module Int32Extensions
        <Extension()>
        Public Function ToNumberInvariantString(value As Integer) As String
            Return value.ToString(CultureInfo.InvariantCulture)
        End Function
    End Module

    ''' <summary>Numbers written in the current culture, grouped, with the given decimals.</summary>
    Public Module NumberExtensions
        <Extension()>
        Public Function ToNumberString(value As Short) As String
            Return value.ToString("N0", CultureInfo.CurrentCulture)
        End Function

        <Extension()>
        Public Function ToNumberString(value As Integer) As String
            Return value.ToString("N0", CultureInfo.CurrentCulture)
        End Function

        <Extension()>
        Public Function ToNumberString(value As Decimal, Optional decimals As Integer = 0) As String
            Return value.ToString("N" & decimals.ToString(CultureInfo.InvariantCulture), CultureInfo.CurrentCulture)
        End Function

        <Extension()>
        Public Function ToCustomString(value As Integer, format As String) As String
            Return value.ToString(format, CultureInfo.CurrentCulture)
        End Function

        <Extension()>
        Public Function ToCustomString(value As Decimal, format As String) As String
            Return value.ToString(format, CultureInfo.CurrentCulture)
        End Function
    End Module

End Namespace

Namespace GallaTor.TimeDateHelpers

    Public NotInheritable Class DateOnlyHelper
        Private Sub New()
        End Sub

        ''' <summary>The date of a column; the default DateOnly for NULL.</summary>
        Public Shared Function FromDB(dRow As DataRow, columnName As String) As DateOnly
            ArgumentNullException.ThrowIfNull(dRow)
            Dim value = dRow(columnName)
            If value Is DBNull.Value Then Return Nothing
            If TypeOf value Is DateOnly Then Return CType(value, DateOnly)
            Return DateOnly.FromDateTime(CDate(value))
        End Function

        Public Shared ReadOnly Property Now As DateOnly
            Get
                Return DateOnly.FromDateTime(Date.Now)
            End Get
        End Property
    End Class

End Namespace

Namespace GallaTor.Data

    Public Class DataProcessingEventArgs
        Inherits EventArgs

        Public Sub New(message As String)
            Me.Message = message
        End Sub

        Public ReadOnly Property Message As String
    End Class

End Namespace

Namespace GallaTor.UI.Core

    Public NotInheritable Class UserMessage
        Private Sub New()
        End Sub

        Public Shared Sub MessageWarning(title As String, text As String)
            Console.Error.WriteLine("[Avertissement] {0} : {1}", title, text)
        End Sub

        Public Shared Sub MessageCritical(title As String, text As String)
            Console.Error.WriteLine("[Erreur] {0} : {1}", title, text)
        End Sub
    End Class

End Namespace
