/*
 * Setup states in steps of ten from zero, each extra name aliasing an existing value.
 */
namespace CongaSupportModels.Setups
{
  public enum States
  {
    Prototype = 00,
    FirstTest = 10,
    Beta = 20,
    Preview = 30,
    Public = 40,
    Dying = 50,
    Archive = 60,
    Prototyp = Prototype,
    ErsterTest = FirstTest,
    Öffentlich = Public,
    Auslaufen = Dying,
    Archiv = Archive
  }
}
