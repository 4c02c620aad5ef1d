''' <summary>
''' Clone copies public properties by reflection. All ten properties here are Double, so a copy
''' holds the same values and shares nothing with the source.
''' </summary>
Public Class VectorProjectPlayGroundClass
    Implements ICloneable
    Private _StartInc, _StartAzm, _TargetRadius, _TargetInc, _TargetAzm, _TargetTVD As Double
    Private _DLS1, _Tangent, _StartMD, _DLS2 As Double

    Public Property StartMD As Double
        Get
            Return _StartMD
        End Get
        Set(value As Double)
            _StartMD = value
        End Set
    End Property

    Public Property Tangent As Double
        Get
            Return _Tangent
        End Get
        Set(value As Double)
            _Tangent = value
        End Set
    End Property

    Public Property DLS1 As Double
        Get
            Return _DLS1
        End Get
        Set(value As Double)
            _DLS1 = value
        End Set
    End Property

    Public Property DLS2 As Double
        Get
            Return _DLS2
        End Get
        Set(value As Double)
            _DLS2 = value
        End Set
    End Property

    Public Property targetTVD As Double
        Get
            Return _TargetTVD
        End Get
        Set(value As Double)
            _TargetTVD = value
        End Set
    End Property

    Public Property TargetAzm As Double
        Get
            Return _TargetAzm
        End Get
        Set(value As Double)
            _TargetAzm = value
        End Set
    End Property

    Public Property TargetInc As Double
        Get
            Return _TargetInc
        End Get
        Set(value As Double)
            _TargetInc = value
        End Set
    End Property

    Public Property TargetRadius As Double
        Get
            Return _TargetRadius
        End Get
        Set(value As Double)
            _TargetRadius = value
        End Set
    End Property

    Public Property StartAzm As Double
        Get
            Return _StartAzm
        End Get
        Set(value As Double)
            _StartAzm = value
        End Set
    End Property

    Public Property StartInc As Double
        Get
            Return _StartInc
        End Get
        Set(value As Double)
            _StartInc = value
        End Set
    End Property

    ''' <summary>
    ''' Deep copy by reflection. Value types and strings are returned as they are. Other objects
    ''' need a public parameterless constructor, or CreateInstance throws. Any exception is logged
    ''' and shown with t, and the function then returns Nothing.
    ''' </summary>
    Private Overloads Function Clone(ByVal vObj As Object) As Object
        Dim t As Integer
        Try
            If vObj IsNot Nothing Then
                If vObj.GetType().IsValueType OrElse vObj.GetType() Is System.Type.GetType("System.String") Then
                    Return vObj
                Else
                    'Artıq yadaş cismi yaradılması fərqli əlaqələrin yaranmasına səbəb ola bilər,klonlanmış yadaş cisminin gündəlik yaranması üçün
                    'həmin obyektin tipinə uyğun İnstance yaradılıb,əidiləcəkdir.
                    Dim vTM As Object = Activator.CreateInstance(vObj.GetType())
                    'IEnumerable tipində olan obyektlər həmcinin iClonable də daşıyırlar,fərklənmə onların aşağıdakı kimi yeri dəyişdirmək yolu ilə baş verir.
                    If vTM.GetType().GetInterface("IEnumerable", True) IsNot Nothing AndAlso vTM.GetType().GetInterface("ICloneable", True) IsNot Nothing Then
                        ' A cloneable collection uses its own Clone, so how deep that copy goes
                        ' depends on the collection type.
                        vTM = CType(vObj, ICloneable).Clone()
                        Return vTM
                    End If
                    'Obyektin xassələrinin dövr olunması və əgər olduqca yadaş cisminin klonlanmasına sövq edədir.
                    For Each vPi As System.Reflection.PropertyInfo In vTM.GetType().GetProperties()
                        ' t counts the properties reached, so the number in the error message
                        ' points to the property being copied when the failure happened.
                        t += 1
                        'əgər xassə IClonable interfeysinə şərik deyilsə,yəni klonlana bilən tipdən deyilsə onda onun uyğun əliçatan surətindən istifadə edəcəyik.
                        'Bu həm də rekursiya da yaradır çünki əlçatan xassəyə görə yenə də Clone funskiyası çağrılır.
                        If vPi.PropertyType.GetInterface("ICloneable") Is Nothing Then
                            ' Read-only properties are skipped and keep their constructor value.
                            ' Fields are never copied.
                            If vPi.CanWrite Then vPi.SetValue(vTM, Clone(vPi.GetValue(vObj, Nothing)), Nothing)
                        Else
                            'XAssə əgər ICloneable tipində xassədirsə onda indstance yaradıb həmin xassəyə aid klona disbetin klonlamma metodunu istifadə 
                            'edəcik və daha sonra həmin parametə Instance olaraq verəcik.
                            If vPi.CanWrite Then
                                ' If this property is Nothing, Clone() throws and the whole copy
                                ' returns Nothing.
                                Dim vChFrom As ICloneable = CType(vPi.GetValue(vObj, Nothing), ICloneable)
                                vPi.SetValue(vTM, vChFrom.Clone(), Nothing)
                            End If
                        End If
                    Next
                    Return vTM
                End If
            End If
            Return Nothing
        Catch ex As Exception
            LogException(ex, "", "")
            MsgBox(ex.Message & t.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns Object, so callers cast it to VectorProjectPlayGroundClass. Nothing means the copy
    ''' failed.
    ''' </summary>
    Public Overloads Function Clone() As Object Implements ICloneable.Clone
        Return Clone(Me)
    End Function
End Class
