' Parses a call to one of the expression language's special functions into a tree node, once the
' function type and the bounds of its argument text are known. A single Select Case on the
' function type builds a SpecialFunction node, stamps the type into Node.Info.SpecialFunction, and
' hands argument parsing to ProcessArgs with a per-argument ArgumentDescriptor array, or with
' Nothing. ObjectSize is folded to a literal, and IIf may be replaced by one of its branches when
' its condition optimizes to a constant. On success the node is marked resolved and pos moves past
' indexEnd. Every failure funnels through the shared mark label, which adds a usage message from
' the function's descriptor text and sets errorFound.
Option Strict On
Option Explicit On

Imports MiveNex.Utilities.MathUtils
Imports MiveNex.Utilities.StringUtils
Imports MiveNex.Utilities.ArrayUtils
Imports MiveNex.Utilities.ExpressionUtils
Imports MiveNex.Geometry.GeometryUtils
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

Namespace MiveNex.FractalTools
Partial Public Class ComplexExpr

  ''' <summary>
  ''' Returns the built node, or Nothing with errorFound set to True and errorText filled. On
  ''' success pos is set to indexEnd + 1. On failure pos is left unchanged, and errorFound is never
  ''' set back to False, so a caller can collect failures across several calls. The child count
  ''' passed to each ComplexExprTreeNode constructor always equals the count handed to ProcessArgs
  ''' and the size of the descriptor array built for that case, so adding an argument means changing
  ''' all three together.
  ''' </summary>
  Private Function ProcessSpecialFunction( _
    ByVal funcType As ComplexExprNode.SpecialFunctionType, _
    ByVal indexBeg As Integer, _
    ByVal indexEnd As Integer, _
    ByVal s As String, _
    ByRef pos As Integer, _
    ByRef errorFound As Boolean, _
    ByRef errorText As String) As ComplexExprTreeNode

    ' Stays Nothing only when funcType matches no Case, or when the ObjectSize lookup fails. The
    ' block after End Select reads the first situation as an unknown function.
    Dim result As ComplexExprTreeNode = Nothing
    ' Cleared only on the unknown-function path. It tells the mark block whether to append the
    ' usage message, so a GoTo from any case keeps it True and gets the usage text.
    Dim ok As Boolean = True

    ' Each Case is its own block scope in VB, which is why argDesc and objIndex can be declared
    ' again in every branch without clashing.
    Select Case funcType

      ' Both array-dimension queries take a single argument and share one node layout. The
      ' function type stored on the node is the only thing that tells them apart later.
      Case ComplexExprNode.SpecialFunctionType.ArrayDim1, _
            ComplexExprNode.SpecialFunctionType.ArrayDim2

        ' The second constructor argument is -1 here. Cases that look up an object type pass that
        ' index in its place instead.
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 1)

        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        ' The array is sized here but is replaced straight away by the one CreateArray returns, so
        ' the declared bound has no effect beyond documenting the argument count.
        Dim argDesc(0) As ArgumentDescriptor
        ' CreateArray fills every slot with the same defaults (ArrayCheckMap.Prevent,
        ' TypeCheckMap.Require, index -1). Each case then overrides only the slots that differ, so
        ' any argument not reset below keeps these defaults.
        argDesc = ArgumentDescriptor.CreateArray(1, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        ' Uses the three-argument Reset: ArrayCheckMap.Require with no extra integer, and type
        ' checking skipped. This lone argument is therefore not held to the type rule the defaults
        ' set.
        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Require, _
                         ArgumentDescriptor.TypeCheckMap.Skip, _
                         -1)
        ' On failure, ProcessArgs is expected to have written errorText. The jump to mark keeps ok
        ' True, so that text is extended with the usage message rather than replaced.
        If Not ProcessArgs(result.Child, 1, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' Min and max share this branch. Their one argument is reset with ArrayCheckMap.Require plus
      ' the integer 1, the four-argument Reset form, and it keeps TypeCheckMap.Require.
      Case ComplexExprNode.SpecialFunctionType.ArrayMin, _
            ComplexExprNode.SpecialFunctionType.ArrayMax

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 1)

        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(0) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(1, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        ' Unlike the ArrayDim branch, this Reset carries the extra integer 1 and keeps type
        ' checking on.
        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Require, 1, _
                         ArgumentDescriptor.TypeCheckMap.Require, -1)
        If Not ProcessArgs(result.Child, 1, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' Takes three arguments. Only the first is reset, to ArrayCheckMap.Require with the integer
      ' 2 and type checking skipped; the second and third keep the CreateArray defaults.
      Case ComplexExprNode.SpecialFunctionType.ArrayOffset

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 3)

        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(2) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(3, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        ' The 2 here is the only place in this method where the four-argument Reset gets a value
        ' other than 1.
        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Require, 2, _
                         ArgumentDescriptor.TypeCheckMap.Skip, -1)
        If Not ProcessArgs(result.Child, 3, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' Both of its two arguments are reset identically, to ArrayCheckMap.Require with 1 and
      ' TypeCheckMap.Require.
      Case ComplexExprNode.SpecialFunctionType.ArrayProductSum

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 2)

        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(1) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(2, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Require, 1, _
                         ArgumentDescriptor.TypeCheckMap.Require, -1)
        argDesc(1).Reset(ArgumentDescriptor.ArrayCheckMap.Require, 1, _
                         ArgumentDescriptor.TypeCheckMap.Require, -1)
        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' Two arguments. Only the second (slot 1) is reset to ArrayCheckMap.Require with 1, so the
      ' first keeps the defaults of ArrayCheckMap.Prevent and TypeCheckMap.Require.
      Case ComplexExprNode.SpecialFunctionType.MathUpdateMinArray, _
            ComplexExprNode.SpecialFunctionType.MathUpdateMaxArray

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 2)

        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(1) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(2, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(1).Reset(ArgumentDescriptor.ArrayCheckMap.Require, 1, _
                         ArgumentDescriptor.TypeCheckMap.Require, -1)

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' Five arguments. Only slot 3, the fourth argument, is reset to ArrayCheckMap.Require with
      ' 1; slots 0, 1, 2 and 4 keep the CreateArray defaults.
      Case ComplexExprNode.SpecialFunctionType.MathBlendValues

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 5)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(4) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(5, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(3).Reset(ArgumentDescriptor.ArrayCheckMap.Require, 1, _
                         ArgumentDescriptor.TypeCheckMap.Require, -1)
        If Not ProcessArgs(result.Child, 5, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' Five arguments. Nothing is passed in place of a descriptor array, so no per-argument
      ' settings come from this method for this function.
      Case ComplexExprNode.SpecialFunctionType.MathWave

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 5)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 5, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      ' Three arguments. Slot 0 is reset to ArrayCheckMap.Require with 1 and TypeCheckMap.Require;
      ' slots 1 and 2 keep the defaults.
      Case ComplexExprNode.SpecialFunctionType.GeometryIsInsidePolygon

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 3)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType
        Dim argDesc(2) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(3, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Require, 1, _
                         ArgumentDescriptor.TypeCheckMap.Require, -1)

        If Not ProcessArgs(result.Child, 3, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' The only case that builds no SpecialFunction node. The argument is read as raw text naming
      ' an object type, and the call is replaced at parse time by a literal.
      Case ComplexExprNode.SpecialFunctionType.ObjectSize

        Dim typeName As String = ""
        ' GetArgumentString fills typeName from the text between indexBeg and indexEnd. On
        ' failure, result is still Nothing but the GoTo bypasses the unknown-function check, so
        ' errorText gets the usage message appended.
        If Not GetArgumentString(s, indexBeg, indexEnd, _
                                 typeName, errorText) Then GoTo mark

        ' Get the index of the object member list
        Dim objIndex As Integer = LookupObjectIndex(typeName)
        ' LookupObjectIndex signals an unknown name with NoMatch. This is the only case in the
        ' method that compares its result against NoMatch before using it.
        If objIndex = NoMatch Then
          errorText = String.Format("Unknown object type '{0}'.", typeName)
          GoTo mark
        End If
        Dim info As ComplexExprObject = m_Objects(objIndex)

        ' The member count is turned into a double literal, so no work remains at evaluation time.
        ' For an object type with 3 members the call becomes the literal 3.0. The literal is still
        ' marked resolved and pos advanced by the success block below.
        result = ComplexExprTreeNode.CreateLiteral(CDbl(info.MemberCount))

      ' These four random functions take no arguments, so the node is built with zero children and
      ' ProcessArgs is never called.
      Case ComplexExprNode.SpecialFunctionType.RandomNumber, _
            ComplexExprNode.SpecialFunctionType.RandomComplexNumber, _
            ComplexExprNode.SpecialFunctionType.RandomBoolean, _
            ComplexExprNode.SpecialFunctionType.RandomPointInUnitDisk

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 0)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        ' A zero-argument call is accepted only when indexEnd is exactly indexBeg + 1, that is,
        ' nothing lies between the two bounds. With indexBeg = 7, indexEnd must be 8; any wider
        ' span is reported as an unexpected argument plus the usage text.
        If indexEnd <> indexBeg + 1 Then
          errorText = "Unexpected argument."
          GoTo mark
        End If

      ' The three ranged random functions share a two-argument layout with no descriptor array.
      Case ComplexExprNode.SpecialFunctionType.RandomNumberInRange, _
            ComplexExprNode.SpecialFunctionType.RandomComplexNumberInRange, _
            ComplexExprNode.SpecialFunctionType.RandomIntegerInRange

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 2)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      ' One argument, with no descriptor array.
      Case ComplexExprNode.SpecialFunctionType.RandomInteger

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 1)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 1, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      ' Both polynomial forms take four arguments and pass no descriptors.
      Case ComplexExprNode.SpecialFunctionType.PolynomialEvaluate, _
            ComplexExprNode.SpecialFunctionType.PolynomialEvaluateDerivative

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 4)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 4, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      ' Two arguments. Only the first is reset to ArrayCheckMap.Require with 1; the second keeps
      ' the default ArrayCheckMap.Prevent.
      Case ComplexExprNode.SpecialFunctionType.HornerEvaluatePolynomial, _
            ComplexExprNode.SpecialFunctionType.HornerEvaluatePolynomialDerivative

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 2)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(1) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(2, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Require, 1, _
                         ArgumentDescriptor.TypeCheckMap.Require, -1)

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' Three arguments. The first two are both reset to ArrayCheckMap.Require with 1, and the
      ' third keeps the defaults.
      Case ComplexExprNode.SpecialFunctionType.HornerEvaluatePolynomialQuotient, _
            ComplexExprNode.SpecialFunctionType.HornerEvaluatePolynomialQuotientDerivative

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 3)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(2) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(3, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Require, 1, _
                         ArgumentDescriptor.TypeCheckMap.Require, -1)
        argDesc(1).Reset(ArgumentDescriptor.ArrayCheckMap.Require, 1, _
                         ArgumentDescriptor.TypeCheckMap.Require, -1)

        If Not ProcessArgs(result.Child, 3, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' Six arguments, the most of any case here, with no descriptor array.
      Case ComplexExprNode.SpecialFunctionType.SolverApply

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 6)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 6, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      ' Four arguments. Only slot 2, the third argument, is reset to ArrayCheckMap.Require with 1.
      Case ComplexExprNode.SpecialFunctionType.SolverApplyToPolynomial

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 4)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(3) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(4, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(2).Reset(ArgumentDescriptor.ArrayCheckMap.Require, 1, _
                         ArgumentDescriptor.TypeCheckMap.Require, -1)

        If Not ProcessArgs(result.Child, 4, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

        ' Color Conversion functions

      Case ComplexExprNode.SpecialFunctionType.ColorFromValue

        ' The Color object index is passed to the node constructor, and no argument descriptor
        ' refers to it. LookupObjectIndex is not checked against NoMatch in this or any later
        ' branch.
        Dim objIndex As Integer = LookupObjectIndex("Color")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, objIndex, 1)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 1, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      ' Here the Color index goes only into the argument descriptor, and the node constructor
      ' receives -1. This is the reverse of ColorFromValue and differs from the other colour
      ' branches, which pass the index to both.
      Case ComplexExprNode.SpecialFunctionType.ColorToValue, _
            ComplexExprNode.SpecialFunctionType.ColorLuminance

        Dim objIndex As Integer = LookupObjectIndex("Color")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 1)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(0) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(1, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        ' The three-argument Reset keeps ArrayCheckMap.Prevent and ties the single argument's type
        ' requirement to the Color object index instead of -1.
        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)

        If Not ProcessArgs(result.Child, 1, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' All five single-colour conversions share one layout. The Color index goes both to the node
      ' constructor and to the requirement on their one argument.
      Case ComplexExprNode.SpecialFunctionType.ColorRGBToHSL, _
            ComplexExprNode.SpecialFunctionType.ColorHSLToRGB, _
            ComplexExprNode.SpecialFunctionType.ColorRGBToHSV, _
            ComplexExprNode.SpecialFunctionType.ColorHSVToRGB, _
            ComplexExprNode.SpecialFunctionType.ColorToGrayscale

        Dim objIndex As Integer = LookupObjectIndex("Color")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, objIndex, 1)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(0) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(1, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)

        If Not ProcessArgs(result.Child, 1, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' Two arguments. The first must match the Color object index, and the second keeps the
      ' default requirement with index -1.
      Case ComplexExprNode.SpecialFunctionType.ColorAdjustBrightness, _
            ComplexExprNode.SpecialFunctionType.ColorAdjustGamma

        Dim objIndex As Integer = LookupObjectIndex("Color")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, objIndex, 2)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(1) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(2, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' Three arguments. Only the first is tied to the Color object index.
      Case ComplexExprNode.SpecialFunctionType.ColorAdjustContrast

        Dim objIndex As Integer = LookupObjectIndex("Color")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, objIndex, 3)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(2) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(3, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)

        If Not ProcessArgs(result.Child, 3, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' Two arguments. The first combines ArrayCheckMap.Require with 1 and the Color object index,
      ' and it is the only colour branch whose argument is reset with ArrayCheckMap.Require.
      Case ComplexExprNode.SpecialFunctionType.ColorAlphaBlend

        Dim objIndex As Integer = LookupObjectIndex("Color")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, objIndex, 2)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(1) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(2, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Require, 1, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' Three arguments. The first two are both tied to the Color object index, and the third
      ' keeps the defaults.
      Case ComplexExprNode.SpecialFunctionType.ColorLinearBlend

        Dim objIndex As Integer = LookupObjectIndex("Color")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, objIndex, 3)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(2) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(3, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)
        argDesc(1).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)

        If Not ProcessArgs(result.Child, 3, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' Five arguments. Slots 0 and 1 are tied to the Color object index; slots 2 to 4 keep the
      ' defaults.
      Case ComplexExprNode.SpecialFunctionType.ColorPowerBlend

        Dim objIndex As Integer = LookupObjectIndex("Color")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, objIndex, 5)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(4) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(5, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)
        argDesc(1).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)

        If Not ProcessArgs(result.Child, 5, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' Four arguments. The Color requirement sits on slots 1 and 2 rather than on the first
      ' argument, which keeps the defaults along with slot 3.
      Case ComplexExprNode.SpecialFunctionType.ColorBlend

        Dim objIndex As Integer = LookupObjectIndex("Color")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, objIndex, 4)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(3) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(4, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(1).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)
        argDesc(2).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)

        If Not ProcessArgs(result.Child, 4, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

        ' Gradient functions

      Case ComplexExprNode.SpecialFunctionType.GradientCount

        ' Zero-argument count query, validated by the same empty-span rule as the random
        ' functions.
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 0)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If indexEnd <> indexBeg + 1 Then
          errorText = "Unexpected argument."
          GoTo mark
        End If

      ' Two arguments with no descriptors. The node carries the Color object index, as the other
      ' colour branches do.
      Case ComplexExprNode.SpecialFunctionType.GradientColor

        Dim objIndex As Integer = LookupObjectIndex("Color")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, objIndex, 2)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      ' Two arguments, with no descriptors and no object index.
      Case ComplexExprNode.SpecialFunctionType.GradientOpacity

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 2)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

        ' Texture functions

      Case ComplexExprNode.SpecialFunctionType.TextureCount

        ' Zero-argument form, with the same indexEnd = indexBeg + 1 requirement.
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 0)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If indexEnd <> indexBeg + 1 Then
          errorText = "Unexpected argument."
          GoTo mark
        End If

      ' Two arguments with no descriptors. The node is built with the Color object index.
      Case ComplexExprNode.SpecialFunctionType.TextureColor

        Dim objIndex As Integer = LookupObjectIndex("Color")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, objIndex, 2)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      ' One argument, no descriptors.
      Case ComplexExprNode.SpecialFunctionType.TextureSize

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 1)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 1, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

        ' CurveTrap/HyperbolicTiling/Transformation functions

      Case ComplexExprNode.SpecialFunctionType.CurveTrapApply

        ' The node is built with the object index looked up for "TrappedPointInfo", and its single
        ' argument gets no descriptor.
        Dim objIndex As Integer = LookupObjectIndex("TrappedPointInfo")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, objIndex, 1)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 1, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      ' Two arguments, no descriptors.
      Case ComplexExprNode.SpecialFunctionType.CurveTrapCircleExists

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 2)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      ' Same two-argument, descriptor-free layout as the circle variant just above; only the
      ' stored function type differs.
      Case ComplexExprNode.SpecialFunctionType.CurveTrapSegmentExists

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 2)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      ' Two arguments, no descriptors.
      Case ComplexExprNode.SpecialFunctionType.HyperbolicTilingApply

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 2)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      Case ComplexExprNode.SpecialFunctionType.HyperbolicTilingIsOdd

        ' Zero-argument form. Any text between the bounds is rejected.
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 0)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If indexEnd <> indexBeg + 1 Then
          errorText = "Unexpected argument."
          GoTo mark
        End If

      Case ComplexExprNode.SpecialFunctionType.HyperbolicTilingIndex

        ' Zero-argument form, checked the same way.
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 0)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If indexEnd <> indexBeg + 1 Then
          errorText = "Unexpected argument."
          GoTo mark
        End If

      Case ComplexExprNode.SpecialFunctionType.HyperbolicTilingIsInCentralPolygon

        ' One argument, no descriptors.
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 1)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 1, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      Case ComplexExprNode.SpecialFunctionType.HyperbolicTilingSymmetryCount

        ' Zero-argument form.
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 0)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If indexEnd <> indexBeg + 1 Then
          errorText = "Unexpected argument."
          GoTo mark
        End If

      Case ComplexExprNode.SpecialFunctionType.HyperbolicTilingPopulateSymmetryArray

        ' The looked-up index is used only for the third argument's requirement, and the node
        ' constructor receives -1.
        Dim objIndex As Integer = LookupObjectIndex("SymmetryTransformationInfo")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 3)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(2) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(3, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        ' Only slot 2 is reset, combining ArrayCheckMap.Require with 1 and the object index found
        ' above; slots 0 and 1 keep the defaults.
        argDesc(2).Reset(ArgumentDescriptor.ArrayCheckMap.Require, 1, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)

        If Not ProcessArgs(result.Child, 3, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      Case ComplexExprNode.SpecialFunctionType.TransformationCount

        ' Zero-argument count query.
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 0)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If indexEnd <> indexBeg + 1 Then
          errorText = "Unexpected argument."
          GoTo mark
        End If

      Case ComplexExprNode.SpecialFunctionType.TransformationApply

        ' Two arguments, no descriptors.
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 2)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      Case ComplexExprNode.SpecialFunctionType.TransformationApplyAll

        ' One argument, no descriptors.
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 1)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 1, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      ' These three orbit queries take no arguments and share the empty-span check.
      Case ComplexExprNode.SpecialFunctionType.OrbitCount, _
            ComplexExprNode.SpecialFunctionType.OrbitZ0, _
            ComplexExprNode.SpecialFunctionType.OrbitC

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 0)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If indexEnd <> indexBeg + 1 Then
          errorText = "Unexpected argument."
          GoTo mark
        End If

      Case ComplexExprNode.SpecialFunctionType.OrbitPoint

        ' One argument, no descriptors.
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 1)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 1, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      Case ComplexExprNode.SpecialFunctionType.TrapCount

        ' Zero-argument form.
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 0)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If indexEnd <> indexBeg + 1 Then
          errorText = "Unexpected argument."
          GoTo mark
        End If

      ' Five trap queries share a one-argument layout with no descriptors. The stored function
      ' type is the only thing that tells them apart.
      Case ComplexExprNode.SpecialFunctionType.TrapValue, _
            ComplexExprNode.SpecialFunctionType.TrapAngle, _
            ComplexExprNode.SpecialFunctionType.TrapIndex, _
            ComplexExprNode.SpecialFunctionType.TrapDelta, _
            ComplexExprNode.SpecialFunctionType.TrapId

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 1)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 1, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      Case ComplexExprNode.SpecialFunctionType.ControllerCount

        ' Zero-argument form.
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 0)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If indexEnd <> indexBeg + 1 Then
          errorText = "Unexpected argument."
          GoTo mark
        End If

      Case ComplexExprNode.SpecialFunctionType.ControllerColor

        ' One argument with no descriptors. The node carries the Color object index.
        Dim objIndex As Integer = LookupObjectIndex("Color")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, objIndex, 1)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If Not ProcessArgs(result.Child, 1, s, indexBeg, indexEnd, _
                           errorText, Nothing) Then GoTo mark

      Case ComplexExprNode.SpecialFunctionType.ControllerColorByOpacity

        ' Takes no arguments yet still passes the Color object index to the node constructor. It
        ' is the only zero-argument case here that does so.
        Dim objIndex As Integer = LookupObjectIndex("Color")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, objIndex, 0)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        If indexEnd <> indexBeg + 1 Then
          errorText = "Unexpected argument."
          GoTo mark
        End If

      Case ComplexExprNode.SpecialFunctionType.PerlinNoiseSum2D, _
           ComplexExprNode.SpecialFunctionType.PerlinNoiseSumAbs2D
        ' The index looked up here feeds only the first argument's requirement; the node itself
        ' gets -1.
        Dim objIndex As Integer = LookupObjectIndex("PerlinNoise")

        ' Two arguments. The second keeps the CreateArray defaults.
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 2)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(1) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(2, _
         ArgumentDescriptor.ArrayCheckMap.Prevent, _
         ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      ' Same pattern as the two-argument branch above, with one more argument. Slot 0 is tied to
      ' the looked-up index, and slots 1 and 2 keep the defaults.
      Case ComplexExprNode.SpecialFunctionType.PerlinNoiseSum3D, _
          ComplexExprNode.SpecialFunctionType.PerlinNoiseSumAbs3D
        Dim objIndex As Integer = LookupObjectIndex("PerlinNoise")

        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 3)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(2) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(3, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)

        If Not ProcessArgs(result.Child, 3, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      Case ComplexExprNode.SpecialFunctionType.CircleReflectPoint

        ' The looked-up index constrains the first of two arguments, and the node constructor
        ' receives -1.
        Dim objIndex As Integer = LookupObjectIndex("Circle")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 2)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(1) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(2, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      Case ComplexExprNode.SpecialFunctionType.MobiusTransformPoint, _
           ComplexExprNode.SpecialFunctionType.MobiusInverseTransformPoint

        ' The forward and inverse forms share this branch. The first argument is tied to the
        ' looked-up index and the second keeps the defaults.
        Dim objIndex As Integer = LookupObjectIndex("Mobius")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 2)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(1) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(2, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      Case ComplexExprNode.SpecialFunctionType.AffineTransformPoint, _
           ComplexExprNode.SpecialFunctionType.AffineInverseTransformPoint

        ' Same layout as the branch above, with the first argument tied to the index found for
        ' "Affine".
        Dim objIndex As Integer = LookupObjectIndex("Affine")
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 2)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType

        Dim argDesc(1) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(2, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(0).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Require, objIndex)

        If Not ProcessArgs(result.Child, 2, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

      Case ComplexExprNode.SpecialFunctionType.IIf

        ' IIf(cond, x, y)
        result = New ComplexExprTreeNode( _
          ComplexExprNode.NodeType.SpecialFunction, -1, 3)
        ' Use SpecialFunction Node member to store the special function type.
        result.Node.Info.SpecialFunction = funcType
        ' The condition, slot 0, keeps the default TypeCheckMap.Require. The two branches skip
        ' type checking here because their types are compared against each other after parsing
        ' instead.
        Dim argDesc(2) As ArgumentDescriptor
        argDesc = ArgumentDescriptor.CreateArray(3, _
          ArgumentDescriptor.ArrayCheckMap.Prevent, _
          ArgumentDescriptor.TypeCheckMap.Require, -1)

        argDesc(1).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Skip, -1)
        argDesc(2).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent, _
                         ArgumentDescriptor.TypeCheckMap.Skip, -1)

        ' Both branches are parsed in full before any folding, so a badly formed unused branch
        ' still fails the call.
        If Not ProcessArgs(result.Child, 3, s, indexBeg, indexEnd, _
                           errorText, argDesc) Then GoTo mark

        ' Requiring equal result types lets the node take the second argument's type below. IIf(c,
        ' x, y) is rejected whenever x and y report different types.
        If result.Child(1).ResultType() <> result.Child(2).ResultType() Then
          errorText = "Argument types for 2nd and 3rd argument must match."
          GoTo mark
        End If

        ' The condition is optimized at parse time. If it collapses to a literal, the choice
        ' between the branches can be made now rather than at evaluation.
        Dim condExpr As ComplexExprTreeNode = Optimize(result.Child(0))
        ' Only the real part R of the literal is tested: any nonzero R picks the second argument,
        ' and 0.0 picks the third. For IIf(1, a, b) the a subtree itself is returned, and no IIf
        ' node remains in the tree.
        If condExpr.IsLiteral() Then
          If condExpr.Node.Literal.R <> 0.0 Then
            ' pos has to be advanced here because these early returns skip the success block,
            ' including its Resolved = True.
            pos = indexEnd + 1
            Return result.Child(1)
          Else
            pos = indexEnd + 1
            Return result.Child(2)
          End If
        Else
          ' A non-constant condition is kept in its optimized form, so it is not simplified again
          ' at each evaluation.
          result.Child(0) = condExpr
        End If
        ' Safe to take from the second argument because the check above has already ensured both
        ' branches share a type.
        result.Node.ResultType = result.Child(1).ResultType()

    End Select

    ' Reached without a jump either after a case succeeded or when funcType matched no Case.
    ' Clearing ok in the second situation keeps "Unknown function." from having a usage message
    ' appended, since the descriptor lookup below is then skipped.
    If result Is Nothing Then
      errorText = "Unknown function."
      ok = False
    Else
      ' Only nodes that reach this point are flagged resolved. IIf branches returned early and
      ' failed calls are not.
      result.Resolved = True
      pos = indexEnd + 1
      Return result
    End If
' Shared exit for every failing path. Each GoTo arrives with ok still True and errorText already
' set by ProcessArgs, GetArgumentString or an explicit message.
mark:
    ' The usage text is taken from SpecialFunctionTypeDescriptors by the enum's integer value, so
    ' that table's order must line up with SpecialFunctionType. The message is added to the
    ' existing errorText through AppendTo rather than replacing it.
    If ok Then
      ' problem encountered - generate a descriptive error message
      Dim usage As String = _
        ComplexExprNode.SpecialFunctionTypeDescriptors()(CInt(funcType))
      AppendTo(errorText, String.Format("Badly formed call to '{0}'", usage))
    End If
    ' Set on every failure, whichever path led here. The caller receives Nothing and must check
    ' this flag or the null result.
    errorFound = True
    Return Nothing

  End Function


End Class
End Namespace
