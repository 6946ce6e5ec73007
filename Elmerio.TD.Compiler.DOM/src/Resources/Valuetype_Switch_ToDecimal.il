  // <CLASS-NAME>: a <CONTROL-TYPE> whose value is read and written as Number, through NullableValue and through
  // GetValue/SetValue of the field lookup interface the class declares.
  .method public hidebysig specialname instance valuetype $NUM_ASSEMBLY$$NUM_NS$.SalDecimal get_NullableValue() cil managed
  {
    .maxstack  8
    ldarg.0
    call       instance string $WIN_ASSEMBLY$$WIN_NS$.<CONTROL-TYPE>::get_Text()
    call       valuetype $NUM_ASSEMBLY$$NUM_NS$.SalDecimal $NUM_ASSEMBLY$$NUM_NS$.SalDecimal::Parse(string)
    ret
  }
  .method public hidebysig specialname instance void set_NullableValue(valuetype $NUM_ASSEMBLY$$NUM_NS$.SalDecimal 'value') cil managed
  {
    .maxstack  8
    ldarg.0
    ldarga.s   'value'
    call       instance string $NUM_ASSEMBLY$$NUM_NS$.SalDecimal::ToString()
    call       instance void $WIN_ASSEMBLY$$WIN_NS$.<CONTROL-TYPE>::set_Text(string)
    ret
  }
  .property instance valuetype $NUM_ASSEMBLY$$NUM_NS$.SalDecimal NullableValue()
  {
    .get instance valuetype $NUM_ASSEMBLY$$NUM_NS$.SalDecimal <NAMESPACE>.<CLASS-NAME>::get_NullableValue()
    .set instance void <NAMESPACE>.<CLASS-NAME>::set_NullableValue(valuetype $NUM_ASSEMBLY$$NUM_NS$.SalDecimal)
  }
  .method public hidebysig newslot virtual final instance valuetype $NUM_ASSEMBLY$$NUM_NS$.SalDecimal GetValue() cil managed
  {
    .maxstack  8
    ldarg.0
    call       instance valuetype $NUM_ASSEMBLY$$NUM_NS$.SalDecimal <NAMESPACE>.<CLASS-NAME>::get_NullableValue()
    ret
  }
  .method public hidebysig newslot virtual final instance void SetValue(valuetype $NUM_ASSEMBLY$$NUM_NS$.SalDecimal 'value') cil managed
  {
    .maxstack  8
    ldarg.0
    ldarg.1
    call       instance void <NAMESPACE>.<CLASS-NAME>::set_NullableValue(valuetype $NUM_ASSEMBLY$$NUM_NS$.SalDecimal)
    ret
  }
