''' <summary>Esta clase encapsula la estructura de un registro DBF</summary>
<Serializable(), System.CLSCompliant(True)> _
Public Class DBFRecord
  ''' <summary>
  ''' First byte of the record: 0x20 for a valid record and 0x2A for a deleted one, as the Boolean
  ''' constructor sets them.
  ''' </summary>
  Public DeletionFlag As Byte
  ''' <summary>
  ''' The upper bound equals NumCampos, so the slots run from 0 through NumCampos.
  ''' </summary>
  Friend mvarValor() As Object

#Region "CONSTRUCTORES-INICIALIZADORES"

  ''' <summary>Construye una estructura DBFRecord con los parámetros provisto</summary>
  ''' <param name="DFlag">Carácter indicador de borrado del registro</param>
  ''' <param name="NumCampos">Número de campos del registro</param>
  ''' <remarks>El constructor de DBFRecord crea una instancia sobre las entradas de la estructura, para la cual
  '''<list type="bullet">
  '''  <item>El parámetro <c>DFlag</c> establece el carácter que se ubicará en la primera posición del registro</item>
  '''  <item>El parámetro <c>NumCampos</c> se utiliza para asignar el valor de la propiedad NumCampos de la instancia</item>
  '''  <item>El par&aacute;metro NumCampos s&oacute;lo cumple una funci&oacute;n informativa, que consiste en ajustar autom&aacute;ticamente el valor de la propiedad homónima de la instancia. El valor mínimo de <c>NumCampos</c> es 0</item>
  '''  <item>Ya que la estructura es enumerable, se garantiza que la última entrada sea siempre 0. Por eso la propiedad NumCampos ajusta automáticamente la dimensión como <c>NumCampos + 1</c></item>
  '''</list></remarks>
  Public Sub New(ByVal DFlag As Byte, ByVal NumCampos As Integer)
    DeletionFlag = DFlag
    ' ReDim takes the upper bound: NumCampos 3 gives four slots, 0 to 3, and NumCampos then
    ' returns 3.
    ReDim mvarValor(NumCampos)
  End Sub

  ''' <summary>Construye una estructura DBFRecord con los parámetros provisto</summary>
  ''' <param name="Valid">Indica si el registro es válido (no borrado)</param>
  ''' <param name="NumCampos">Número de campos del registro</param>
  ''' <remarks>El constructor de DBFRecord crea una instancia sobre las entradas de la estructura, para la cual
  '''<list type="bullet">
  '''  <item>El parámetro <c>Valid</c> establece el carácter que se ubicará en la primera posición del registro
  '''   <list type="bullet">
  '''     <item>Si <c>Valid = True</c> se incluye un carácter de espacio (0x20)</item>
  '''     <item>Si <c>Valid = False</c> se incluye un carácter asterisco (0x2A)</item>
  '''   </list></item>
  '''  <item>El parámetro <c>NumCampos</c> se utiliza para asignar el valor de la propiedad NumCampos de la instancia</item>
  '''  <item>El par&aacute;metro NumCampos s&oacute;lo cumple una funci&oacute;n informativa, que consiste en ajustar autom&aacute;ticamente el valor de la propiedad homónima de la instancia. El valor mínimo de <c>NumCampos</c> es 0</item>
  '''  <item>Ya que la estructura es enumerable, se garantiza que la última entrada sea siempre 0. Por eso la propiedad NumCampos ajusta automáticamente la dimensión como <c>NumCampos + 1</c></item>
  '''</list></remarks>
  Public Sub New(ByVal Valid As Boolean, ByVal NumCampos As Integer)
    If Valid Then
      ' Hex 20 is 32, the space character; hex 2A is 42, the asterisk.
      DeletionFlag = Convert.ToByte("20", 16)
    Else
      DeletionFlag = Convert.ToByte("2A", 16)
    End If

    ReDim mvarValor(NumCampos)
  End Sub

  Public Sub New()
    Me.New(True, 0)
  End Sub

#End Region

  Public ReadOnly Property Item(ByVal i As Integer) As Object
    Get
      Return Valor(i)
    End Get
  End Property

  ''' <summary>Copia los valores de otro registro en el actual</summary>
  ''' <param name="newRec">Registro con iguales valores</param>
  '''   <remarks>El método Iguala de <c>DBFRecord</c> establece el número de campos de la instancia en el valor del mismo
  '''  parámetro del registro usado como argumento. Esto <em>borra</em> el contenido del registro actual e identifica las entradas
  '''  de uno y otro; el D&eacute;cimo campo (índice 9) del registro actual asumir&aacute; el valor del D&eacute;cimo campo del registro
  '''  que se pasa como par&aacute;metro, así en sus dimensiones originales sean diferentes, por ejemplo.</remarks>
  Public Sub Iguala(ByVal newRec As DBFRecord)
    Dim campo As Integer
    ' Only indexes 1 to NumCampos are copied, so slot 0 comes out as Nothing.
    Dim CamposActuales As Integer = newRec.NumCampos
    DeletionFlag = newRec.DeletionFlag

    ' ReDim without Preserve drops every current value before the copy.
    ReDim mvarValor(CamposActuales)

    For campo = 1 To CamposActuales
      mvarValor(campo) = newRec.mvarValor(campo)
    Next campo

  End Sub

#Region "PROPIEDADES"
  ''' <summary>Indica el número de campos del registro</summary>
  ''' <remarks>La propiedad NumCampos de <c>DBFRecord</c> indica el número de campos que tiene en la actualidad el registro
  ''' <para>Ya que la estructura es enumerable, se garantiza que la última entrada sea siempre 0. Por eso la propiedad NumCampos retorna el valor del tamaño actual y se ajusta dicho valor restándole una unidad</para>
  ''' <para>Pese a que la propiedad NumCampos da una indicación de la dimensión actual, <em>no</em> está permitido <em>asignar</em> un nuevo valor a ésta, ya que el argumento de<c>DBFRecord.Iguala</c> se usa justamente para establecer las dimensiones</para></remarks>
  Public ReadOnly Property NumCampos() As Integer
    Get
      ' Esto funciona porque mvarValores() se redimensiona
      ' para acomodarse a lo que llega del primer record
      ' (el que se utiliza para establecer la fila de encabezado)
      If mvarValor Is Nothing Then
        ' An array that was never sized reads as zero fields.
        Return 0
      Else
        Return UBound(mvarValor)
      End If
    End Get
  End Property

  ''' <summary>Accede o establece el valor de un campo en el registro</summary>
  ''' <param name="index">Indice del campo al que se le quiere acceder o establecer un nuevo valor</param>
  ''' <value>Si el indice está en un rango apropiado, value<c>Valor</c> se establece en <c>mvarValor(index)</c></value>
  ''' <remarks>La propiedad Valor de <c>DBFRecord</c> corresponde al indice de la estructura usada para almacenar los valores de los campos el registro</remarks>
  ''' <exception cref="System.IndexOutOfRangeException">Si el indice está fuera del rango aceptable</exception>
  Default Public Property Valor(ByVal index As Integer) As Object
    Get
      ' Both 0 and NumCampos are valid. Any other index throws, in the getter and the setter
      ' alike.
      If index >= 0 And index <= NumCampos Then
        Return mvarValor(index)
      Else
        Throw New System.IndexOutOfRangeException("An attempt has been made to retrieve the value of an inexistent DB field")
      End If
    End Get

    Set(ByVal Value As Object)
      If index >= 0 And index <= NumCampos Then
        mvarValor(index) = Value
      Else
        Throw New System.IndexOutOfRangeException("An attempt has been made to set the value of an inexistent DB field")
      End If
    End Set
  End Property

#End Region
End Class
