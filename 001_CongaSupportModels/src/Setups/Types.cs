/*
 * Setup types 0, 10 and 20, with alias names for the first two.
 */
namespace CongaSupportModels.Setups
{
  public enum Types
  {
    Product = 00,
    BaseComponent = 10,
    Update = 20,
    Produkt = Product,
    Basiskomponente = BaseComponent
  }
}
