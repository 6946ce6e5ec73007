  // <CLASS-NAME>: a <CONTROL-TYPE> whose value is read and written as String.
  .method public hidebysig specialname instance string get_Value() cil managed
  {
    .maxstack  8
    ldarg.0
    call       instance string [System.Windows.Forms]System.Windows.Forms.Control::get_Text()
    ret
  }
  .method public hidebysig specialname instance void set_Value(string 'value') cil managed
  {
    .maxstack  8
    ldarg.0
    ldarg.1
    call       instance void [System.Windows.Forms]System.Windows.Forms.Control::set_Text(string)
    ret
  }
  .property instance string Value()
  {
    .get instance string <NAMESPACE>.<CLASS-NAME>::get_Value()
    .set instance void <NAMESPACE>.<CLASS-NAME>::set_Value(string)
  }
