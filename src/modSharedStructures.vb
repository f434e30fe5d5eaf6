''' <summary>
''' Declares data-only structures and enums that hold gradient display settings, real-time lambda
''' samples, graph buffers, window placement, and table settings for user, p_comp, tc, PWM and vvc
''' data. There are no methods here, so other code must fill these fields. Each array declared with
''' empty parentheses is Nothing until that code sizes it, for example with ReDim. Copying one of
''' these structures copies its array references, so element changes made through one copy show in
''' the other.
''' </summary>
Public Structure myGradientStruct
  Public gradientEnable As Boolean
  Public gradientType As Byte
  Public tracerEnable As Boolean
  Public tracerType As Byte
  Public tracerColor As Color
  Public maxValue As Single
  Public minValue As Single
  Public format As String
  Public gridMax As Single
  Public gridMin As Single
  Public minLambdaValue As Single
  Public maxLambdaValue As Single
  Public numAverages As Integer
End Structure

Public Structure realTimeLambdaType
  ''' <summary>
  ''' rpm is unsigned, from 0 to 65535, but load is a signed Short, from -32768 to 32767, so load
  ''' can carry negative values.
  ''' </summary>
  Public rpm As UShort
  Public load As Short

  Public rpmI1 As Byte
  Public rpmI2 As Byte
  Public loadI1 As Byte
  Public loadI2 As Byte

  Public lambda As UShort
End Structure

''' <summary>
''' The members start at 1, so a variable of this enum that is never assigned holds 0 and matches no
''' named member.
''' </summary>
Public Enum myMsgBoxType As Integer
  YesNo = 1
  Ok = 2
  Critical = 3
  FindEcu = 4
  YesNoCancel = 5
End Enum

''' <summary>
''' As with myMsgBoxType, the default value 0 matches no member.
''' </summary>
Public Enum myMsgBoxAnswer As Integer
  Yes = 1
  No = 2
  Direct = 3
  Networked = 4
  Cancel = 5
End Enum

''' <summary>
''' In a new realTimegraphType every array is Nothing and every Integer and Single is 0. yRaw, xData
''' and yData have two dimensions, while xRaw has one.
''' </summary>
Public Structure realTimegraphType
  Public xRaw() As Single
  Public yRaw(,) As Single
  Public xData(,) As Single
  Public yData(,) As Single
  Public timeCounter() As Single
  Public indexEnd As Integer
  Public indexMax As Integer
  Public xMin As Single
  Public xMax As Single
  Public yMin() As Single
  Public yMax() As Single
  Public windowLeft() As Integer
  Public windowTop() As Integer
  Public windowHeight() As Integer
  Public windowWidth() As Integer
  Public cursorAIndex As Integer
  Public cursorBIndex As Integer
End Structure


Public Structure windowType
  Public top As Integer
  Public left As Integer
  Public width As Integer
  Public height As Integer
  Public open As Boolean
  Public windowState As Integer  'Maximized, normal, etc... 
End Structure

Public Structure userType
  Public enable As Byte
  Public channelArray() As Short
  Public typeArray() As Short
  Public channel As Byte
  Public type As Byte
  Public channelFormat As String
  Public typeFormat As String
  Public nameArray() As Byte
  Public nameString As String
End Structure

Public Structure p_compType
  Public array(,) As Short
  Public pressureArray() As Short
  Public tpsArray() As Short
End Structure

Public Structure tcType
  Public enable As Byte
  Public xArray() As Short
  Public yArray() As Short
  Public xType As Byte
  Public yType As Byte
  Public array(,) As Short
End Structure

Public Structure pwmType
  Public enable As Byte
  Public xArray() As Short
  Public yArray() As Short
  Public xType As Byte
  Public yType As Byte

  ''' <summary>
  ''' This table holds Bytes from 0 to 255, while tcType keeps its table as Short.
  ''' </summary>
  Public array(,) As Byte
  Public closedLoopFlag As Byte
  Public closedLoopType As Byte
  Public gainP As Short
  Public gainI As Short
  Public gainD As Short
  Public maxPwm As Byte
  Public minPwm As Byte
  Public filter As Byte
  Public deadBand As Short
  Public direction As Byte

  Public armChannel As Byte
  Public armCondition As Byte
  Public armValue As Short

  Public startChannel As Byte
  Public startCondition As Byte
  Public startValue As Short

  Public feedForwardRefArray() As Byte
  Public feedForwardPwmArray() As Byte
  Public disableValue As Byte
End Structure

Public Structure vvcType
  Public angleArray(,) As Byte
  Public enable As Byte
  Public gainP As Short
  Public gainI As Short
  Public maxPwm As Byte
  Public mapping As Byte
End Structure
