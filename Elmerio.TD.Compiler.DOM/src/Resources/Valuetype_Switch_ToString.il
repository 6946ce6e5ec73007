  // <CLASS-NAME>: a <CONTROL-TYPE> whose value is read and written as String, through Value and through
  // GetValue/SetValue of the field lookup interface the class declares.
  .method public hidebysig specialname instance string get_Value() cil managed
  {
    .maxstack  8
    ldarg.0
    call       instance string $WIN_ASSEMBLY$$WIN_NS$.<CONTROL-TYPE>::get_Text()
    ret
  }
  .method public hidebysig specialname instance void set_Value(string 'value') cil managed
  {
    .maxstack  8
    ldarg.0
    ldarg.1
    call       instance void $WIN_ASSEMBLY$$WIN_NS$.<CONTROL-TYPE>::set_Text(string)
    ret
  }
  .property instance string Value()
  {
    .get instance string <NAMESPACE>.<CLASS-NAME>::get_Value()
    .set instance void <NAMESPACE>.<CLASS-NAME>::set_Value(string)
  }
  .method public hidebysig newslot virtual final instance string GetValue() cil managed
  {
    .maxstack  8
    ldarg.0
    call       instance string <NAMESPACE>.<CLASS-NAME>::get_Value()
    ret
  }
  .method public hidebysig newslot virtual final instance void SetValue(string 'value') cil managed
  {
    .maxstack  8
    ldarg.0
    ldarg.1
    call       instance void <NAMESPACE>.<CLASS-NAME>::set_Value(string)
    ret
  }
