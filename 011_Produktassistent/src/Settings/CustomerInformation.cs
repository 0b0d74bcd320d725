/*
 * Holds contact and address data for a customer and its user, and `Copy` returns a shallow
 * duplicate, so editing the copy's string properties leaves the source unchanged.
 */
namespace Produktassistent.Settings
{
    public class CustomerInformation
    {
        public int CustomerId { get; set; }
        public string Company { get; set; }
        public string Name { get; set; }
        public string AddressCity { get; set; }
        public string AddressName { get; set; }
        public string AddressPostCode { get; set; }
        public string AddressStreet { get; set; }
        public string UserFirstName { get; set; }
        public string UserLastName { get; set; }
        public string UserEmail { get; set; }
        public string UserTelefone { get; set; }

        public CustomerInformation Copy() => (CustomerInformation)MemberwiseClone();
    }
}
