namespace nsoftware.core
{
  // Owner of a card validation core (the Cardvalidator component).
  internal interface ibp41fu
  {
  }
}
