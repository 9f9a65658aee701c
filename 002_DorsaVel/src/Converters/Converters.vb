Option Compare Binary
Option Explicit On

Imports System.Globalization
Imports System.Windows.Controls
Imports System.Windows.Data
Imports ValmeZo
Imports Crono.Sql

Namespace Converters
''' <summary>
''' Convierte un valor a Boolean, en función de si es o no NULL
''' </summary>
Public Class NullToBooleanConverter
    Implements IValueConverter

    ''' <summary>
    ''' Convierte un valor a Boolean, en función de si es o no NULL
    ''' </summary>
    ''' <param name="value">Valor</param>
    ''' <param name="targetType">Tipo</param>
    ''' <param name="parameter">Parámetro</param>
    ''' <param name="culture">Cultura</param>
    ''' <returns>Boolean</returns>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' Strings are checked first, so a numeric string such as "-1" is true as long as it is not
        ' empty.
        If TypeOf value Is String Then
            Return Not String.IsNullOrEmpty(CType(value, String))
        ElseIf IsNumeric(value) Then
            ' Numbers count as having a value only when they are zero or positive; a negative
            ' number such as -1 gives False.
            Return value >= 0
        Else
            ' Campos de texto o IsNullable
            Return value IsNot Nothing AndAlso value IsNot DBNull.Value
        End If
    End Function

    ''' <summary>
    ''' No soportado
    ''' </summary>
    ''' <param name="value">Valor</param>
    ''' <param name="targetType">Tipo</param>
    ''' <param name="parameter">Parámetro</param>
    ''' <param name="culture">Cultura</param>
    ''' <returns>NotImplementedException</returns>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function

End Class

''' <summary>
''' Convierte un valor a Visibility en función de si es NULL o no
''' </summary>
Public Class NullToVisibilityConverter
    Implements IValueConverter

    ''' <summary>
    ''' Referencia al <see cref="BooleanToVisibilityConverter"/> que se usa para convertir el valor
    ''' </summary>
    Private Shared ReadOnly Property BooleanToVisibilityConverter As BooleanToVisibilityConverter
        Get
            Return ConverterHandlerExtension.GetValueConverter(Of BooleanToVisibilityConverter)()
        End Get
    End Property

    ''' <summary>
    ''' Convierte un valor a Visibility, en función de si es o no NULL
    ''' </summary>
    ''' <param name="value">Valor</param>
    ''' <param name="targetType">Tipo</param>
    ''' <param name="parameter">Parámetro</param>
    ''' <param name="culture">Cultura</param>
    ''' <returns>Visibility</returns>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim tieneValor As Boolean

        If TypeOf value Is String Then
            tieneValor = Not String.IsNullOrEmpty(CType(value, String))
        Else
            ' Campos de texto o IsNullable
            tieneValor = value IsNot Nothing AndAlso value IsNot DBNull.Value
        End If

        ' BooleanToVisibilityConverter maps True to Visible and False to Collapsed.
        Return BooleanToVisibilityConverter.Convert(tieneValor, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' No soportado
    ''' </summary>
    ''' <param name="value">Valor</param>
    ''' <param name="targetType">Tipo</param>
    ''' <param name="parameter">Parámetro</param>
    ''' <param name="culture">Cultura</param>
    ''' <returns>NotImplementedException</returns>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class

''' <summary>
''' Converts numbers to the Type given in parameter, or to String when the target is String. The
''' same logic runs in both directions.
''' </summary>
Public Class NumericConverter
    Implements IValueConverter

    ''' <summary>
    ''' Convierte un valor numérico al tipo enviado en parameter, o a String
    ''' </summary>
    ''' <param name="value">Valor</param>
    ''' <param name="targetType">Tipo</param>
    ''' <param name="parameter">Tipo al que se convierte el valor</param>
    ''' <param name="culture">Cultura</param>
    ''' <returns>Valor convertido o Nothing</returns>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' AndAlso binds tighter than OrElse: the result is Nothing for a null value, or for a
        ' string that is not numeric.
        If value Is Nothing OrElse TypeOf value Is String AndAlso Not CStr(value).IsNumericString Then Return Nothing
        If TypeOf parameter Is Type AndAlso value IsNot Nothing AndAlso value.GetType IsNot parameter Then
            Dim target = DirectCast(parameter, Type)
            ' ChangeType uses the current culture and throws when the value cannot be represented
            ' in the target type.
            Return System.Convert.ChangeType(value, target)
        ElseIf targetType Is GetType(String) Then
            Return value?.ToString()
        ElseIf TypeOf parameter Is Type Then
            Return value
        End If
        ' Reached when no parameter Type is given and the target is not String.
        Return Nothing
    End Function

    ''' <summary>
    ''' Realiza la misma conversión que Convert
    ''' </summary>
    ''' <param name="value">Valor</param>
    ''' <param name="targetType">Tipo</param>
    ''' <param name="parameter">Parámetro</param>
    ''' <param name="culture">Cultura</param>
    ''' <returns>Valor convertido o Nothing</returns>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Convert(value, targetType, parameter, culture)
    End Function

End Class

''' <summary>
''' Convierte el Operator del Control a SelectionMode
''' </summary>
Public Class OperadorToSelectionModeConverter
    Implements IValueConverter

    ''' <summary>
    ''' Pass this constant as the parameter to get SelectionMode.Extended instead of Multiple.
    ''' </summary>
    Public Const ExtendedSelectionFlag As Boolean = True

    ''' <summary>
    ''' Convierte el valor que especifica el OperadorType en el SelectionMode de Wpf correspondiente
    ''' </summary>
    ''' <param name="value">Debe ser un valor de <see cref="Crono.Sql.OperatorType"/></param>
    ''' <param name="targetType"></param>
    ''' <param name="parameter">Si se envía True (<see cref="OperadorToSelectionModeConverter.ExtendedSelectionFlag"/>) retorna SelectionMode.Extended en lugar de SelectionMode.Multiple</param>
    ''' <param name="culture"></param>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is OperatorType Then
            If CType(value, OperatorType).EsLista OrElse CInt(value) = 17 Then
                ' Late-bound comparison, so a parameter given as the text "True" in XAML also
                ' selects Extended.
                If parameter = True Then
                    Return SelectionMode.Extended
                Else
                    Return SelectionMode.Multiple
                End If
            Else
                Return SelectionMode.Single
            End If
        Else
            ' Values that are not an OperatorType pass through unchanged.
            Return value
        End If
    End Function

    ''' <summary>
    ''' No soportado
    ''' </summary>
    ''' <param name="value">Valor</param>
    ''' <param name="targetTypes">Tipo</param>
    ''' <param name="parameter">Parámetro</param>
    ''' <param name="culture">Cultura</param>
    ''' <returns>NotImplementedException</returns>
    Public Function ConvertBack(value As Object, targetTypes As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function

End Class

''' <summary>
''' Convierte un objeto en un IEnumerable que contiene el objeto; si el objeto
''' es Nothing o DBNull retorna un <see cref="IEnumerable"/> vacío. También se
''' puede establecer el tipo de la lista contenedora en parameter
''' </summary>
Public Class SingleObjectToIEnumerable
    Implements IValueConverter

    ''' <summary>
    ''' Convierte un objeto en un IEnumerable que contiene el objeto; si el objeto
    ''' es Nothing retorna un <see cref="IEnumerable"/> vacío. También se
    ''' puede establecer el tipo de la lista contenedora en parameter
    ''' </summary>
    ''' <param name="value">Objeto a incluir en la lista</param>
    ''' <param name="targetType">Tipo a convertir, que debe ser un <see cref="IEnumerable"/></param>
    ''' <param name="parameter">Objeto de conversión, si se envía un Type retorna una lista de <paramref name="parameter"/></param>
    ''' <param name="culture">Cultura</param>
    ''' <returns>IEnumerable</returns>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim lista As IList
        ' The list's element type is the parameter Type when given. Otherwise it is the value's
        ' runtime type, or Object when the value is Nothing.
        If TypeOf parameter Is Type Then
            lista = CreateList(DirectCast(parameter, Type))
        Else
            lista = CreateList(value?.GetType())
        End If
        ' A null value gives an empty list. A value that does not match a parameter Type makes Add
        ' throw.
        If value IsNot Nothing Then lista.Add(value)
        Return lista
    End Function

    ''' <summary>
    ''' Crea una lista con el tipo dado
    ''' </summary>
    ''' <param name="tipo">Tipo de los elementos de la lista</param>
    Private Shared Function CreateList(ByVal tipo As Type) As IList
        Return CType(GetType(List(Of )).MakeGenericType(tipo.IfIsNull(GetType(Object))).Create(Nothing), IList)
    End Function

    ''' <summary>
    ''' No soportado
    ''' </summary>
    ''' <param name="value">Valor</param>
    ''' <param name="targetType">Tipo</param>
    ''' <param name="parameter">Parámetro</param>
    ''' <param name="culture">Cultura</param>
    ''' <returns>NotImplementedException</returns>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function

End Class

''' <summary>
''' Convierte un String en un <see cref="List(Of String)"/>
''' </summary>
Public Class StringToIEnumerable
    Implements IValueConverter


    ''' <summary>
    ''' Convierte un IEnumerable(Of String) en un String, uniendo los elementos con <paramref name="parameter"/>
    ''' </summary>
    ''' <param name="value">IEnumerable(Of String)</param>
    ''' <param name="targetType">Tipo destino</param>
    ''' <param name="parameter">Separador; si es Nothing se usa un espacio (" ")</param>
    ''' <param name="culture">Cultura</param>
    ''' <returns>String</returns>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' Default separator is a single space.
        If parameter Is Nothing Then parameter = " "
        If value Is Nothing Then
            Return String.Empty
        Else
            Return TryCast(value, IEnumerable(Of String)).Join(CType(parameter, String))
        End If
    End Function

    ''' <summary>
    ''' Convierte el string, de un conjunto de palabras separadas por <paramref name="parameter"/>, en un <see cref="List(Of String)"/>. Por ejemplo: "car, house, mouse" para "," debe retornar una lista con 3 elementos
    ''' </summary>
    ''' <param name="value">String</param>
    ''' <param name="targetType">Tipo destino</param>
    ''' <param name="parameter">Separador; si es Nothing se usa un espacio (" ")</param>
    ''' <param name="culture">Cultura</param>
    ''' <returns>List(Of String)</returns>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        If parameter Is Nothing Then parameter = " "
        If value Is Nothing Then
            Return String.Empty
        Else
            ' Unless the separator is a space, all spaces are removed before splitting. With "," the text "car, house, mouse" gives
            ' "car", "house" and "mouse".
            Dim texto = If(parameter.ToString = " ", value.ToString, value.ToString.Replace(" ", String.Empty))
            Return texto.Split(parameter.ToString, StringSplitOptions.None).ToList
        End If
    End Function

End Class

''' <summary>
''' Concatena los objetos de un IList en un String
''' </summary>
Public Class IEnumerableToString
    Implements IValueConverter
    ''' <summary>
    ''' Referencia al <see cref="StringToIEnumerable"/> que se usa para convertir el inverso de esta conversión
    ''' </summary>
    Private Shared ReadOnly StringIenumerableConverter As New StringToIEnumerable
    ''' <summary>
    ''' Convierte la el IList que entra a un String concatenado de los objetos
    ''' </summary>
    ''' <param name="value">Ilist</param>
    ''' <param name="targetType">Tipo de conversión. Al ser un List(Of String) debemos convertirlo a String</param>
    ''' <param name="parameter">Parámetro de la conversión, se enviará a <see cref="StringToIEnumerable"/> lo que indique el separador de los elementos</param>
    ''' <param name="culture">Cultura</param>
    ''' <returns>String</returns>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' A String is itself an IEnumerable of Char, so "ab" becomes "a b" with the default
        ' separator.
        If TypeOf value Is IEnumerable Then
            ' Null items are dropped and the rest are joined with ToString; {1, Nothing, 3} gives
            ' "1 3" with the default separator.
            Return StringIenumerableConverter.Convert((From item In DirectCast(value, IEnumerable) Where item IsNot Nothing Select texto = item.ToString), targetType, parameter, culture)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' No soportado
    ''' </summary>
    ''' <param name="value">Valor</param>
    ''' <param name="targetType">Tipo</param>
    ''' <param name="parameter">Parámetro</param>
    ''' <param name="culture">Cultura</param>
    ''' <returns>NotImplementedException</returns>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class

''' <summary>
''' Convierte el tipo de un objeto en un Boolean, para ello en el parameter debe enviarse el tipo; y en el value el objeto
''' </summary>
Public Class TypeEqualConverter
    Implements IValueConverter

    ''' <summary>
    ''' Retorna valor de <see cref="AreEqualConverter"/> enviando como primer parámetro value.GetType
    ''' </summary>
    ''' <param name="value">Objeto del cual se va a comparar el tipo con parameter</param>
    ''' <param name="targetType">Tipo de destino</param>
    ''' <param name="parameter">Un Type contra el cual se compara el tipo de value</param>
    ''' <param name="culture">Cultura</param>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' A null value is compared as Nothing, not as a type.
        Return AreEqualConverter.Singleton.Convert(value?.GetType, targetType, parameter, culture)
    End Function

    ''' <summary>
    ''' Retorna valor de <see cref="AreEqualConverter"/> enviando como primer parámetro value.GetType
    ''' </summary>
    ''' <param name="value">Objeto del cual se va a comparar el tipo con parameter</param>
    ''' <param name="targetType">Tipo de destino</param>
    ''' <param name="parameter">Un Type contra el cual se compara el tipo de value</param>
    ''' <param name="culture">Cultura</param>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return AreEqualConverter.Singleton.ConvertBack(value?.GetType, targetType, parameter, culture)
    End Function
End Class

''' <summary>
''' Convierte un Boolean que indica si el objeto es, deriva o implementa el objeto pasado como parameter
''' </summary>
Public Class TypeInheritsConverter
    Implements IValueConverter

    ''' <summary>
    ''' Convierte un Boolean que indica si el objeto es, deriva o implementa el objeto pasado como parameter
    ''' </summary>
    ''' <param name="value">Objeto a verificar el tipo</param>
    ''' <param name="targetType">El tipo de destino (Boolean)</param>
    ''' <param name="parameter">Tipo a comparar</param>
    ''' <param name="culture">Cultura</param>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' A null value matches only when no parameter is given.
        If value Is Nothing Then Return parameter Is Nothing
        ' IsAssignableFrom is true for the same type, a base class or an implemented interface. A
        ' parameter that is not a Type always gives False.
        Return TypeOf parameter Is Type AndAlso DirectCast(parameter, Type).IsAssignableFrom(value.GetType)
    End Function

    ''' <summary>
    ''' No soportado
    ''' </summary>
    ''' <param name="value">Valor</param>
    ''' <param name="targetType">Tipo</param>
    ''' <param name="parameter">Parámetro</param>
    ''' <param name="culture">Cultura</param>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class


''' <summary>
''' Convierte un Uri en un String y viceversa
''' </summary>
Public Class UriToStringConverter
    Implements IValueConverter

    ''' <summary>
    ''' Convierte un Uri en un String
    ''' </summary>
    ''' <param name="value">Uri</param>
    ''' <param name="targetType">Tipo</param>
    ''' <param name="parameter">Parámetro</param>
    ''' <param name="culture">Cultura</param>
    ''' <returns>String</returns>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' OriginalString returns the text as it was entered, not a normalized form. A value that
        ' is not a Uri makes the cast throw.
        Return CType(value, Uri)?.OriginalString
    End Function

    ''' <summary>
    ''' Convierte un String en un Uri 
    ''' </summary>
    ''' <param name="value">String</param>
    ''' <param name="targetType">Tipo</param>
    ''' <param name="parameter">Parámetro</param>
    ''' <param name="culture">Cultura</param>
    ''' <returns>Uri</returns>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Text that cannot become a Uri returns Binding.DoNothing, so the source property keeps
        ' its previous value.
        Return If(CStr(value).TryToUri, Binding.DoNothing)
    End Function

End Class
End Namespace
