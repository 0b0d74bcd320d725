/*
 * User types 0, 10 and 20, with Kunde aliasing Customer.
 */
namespace CongaSupportModels.Setups
{
  public enum UserTypes
  {
    Intern = 00,
    Customer = 10,
    Partner = 20,
    Kunde = Customer
  }
}
