Namespace Global.TTtext.FRW

    ''' <summary>A text box whose text can be read as a number.</summary>
    Public Class TTtext
        Inherits System.Web.UI.WebControls.TextBox

        ''' <summary>The text as a Double; 0 when it is blank.</summary>
        Public ReadOnly Property NumericValue() As Double
            Get
                If Trim(Text) = "" Then Return 0
                Return Double.Parse(Text, Globalization.CultureInfo.InvariantCulture)
            End Get
        End Property
    End Class

End Namespace
