Option Explicit On
Option Strict On

Partial Public Class MEvSessionValues

#Region "ClearAll and AddValue"

  ''' <summary>
  ''' Empties the list, both dictionaries and the role defaults, and clears the refresh error. The
  ''' refresh flag is left as it is, as in MEvStateValues.ClearAll.
  ''' </summary>
  Public Sub ClearAll()
    Clear()
    m_DictionaryByKey.Clear()
    m_DictionaryByLabel.Clear()
    m_aDefaultValue = New MEvSessionValue() {}
    m_intDefaultValueSize = 0
    m_blnRefreshError = False
  End Sub

  ''' <summary>
  ''' Adds a value to the list and indexes it by key and, when it has one, by RRC label. A default
  ''' value becomes the default of its session role, replacing an earlier default of that role. A
  ''' repeated key or non-empty label throws ArgumentException after the value is in the list.
  ''' </summary>
  Friend Sub AddValue(ByVal oSessionValue As MEvSessionValue)
    Add(oSessionValue)
    m_DictionaryByKey.Add(oSessionValue.KeyValue, oSessionValue)
    If 0 < Len(oSessionValue.RRCLabel) Then m_DictionaryByLabel.Add(oSessionValue.RRCLabel, oSessionValue)
    If oSessionValue.IsDefault Then Me.DefaultValue(oSessionValue.SessionRoleId) = oSessionValue
  End Sub

#End Region   ' ClearAll and AddValue

End Class
