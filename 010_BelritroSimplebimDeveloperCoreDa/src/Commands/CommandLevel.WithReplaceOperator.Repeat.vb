Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace Commands
''' <summary>
''' Defines the execution level of a command
''' </summary>
''' <remarks></remarks>
Public Enum CommandLevel
  ''' <summary>
  ''' The level indicates switching the global cube stats (e.g. camera setup, selection context switch)
  ''' </summary>
  ''' <remarks></remarks>
  Cube = 1

  ''' <summary>
  ''' Execution level for performance optimized model switching
  ''' </summary>
  ''' <remarks>New IFC model event handling</remarks>
  Model = 2

  ''' <summary>
  ''' Execution level for filtering or other calculations required zo obtain the model view
  ''' </summary>
  ''' <remarks>Creation of instances, attribute filter</remarks>
  ModelView = 3

End Enum


''' <summary>
''' 
''' </summary>
''' <remarks></remarks>
Public Enum ReplaceCellValueStringOperator

  ''' <summary>
  ''' The values start at 1. An unset field holds 0, which matches no member.
  ''' </summary>
  Everything = 1
  Start = 2
  [End] = 3
  Anywhere = 4
  RegularExpression = 5
  ''' <summary>
  ''' RegularExpressionInverse is the inverse of RegularExpression (5) and carries the next value,
  ''' 6.
  ''' </summary>
  RegularExpressionInverse = 6

End Enum

End Namespace
