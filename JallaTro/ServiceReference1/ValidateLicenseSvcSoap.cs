// Service contract of the licence web service, implemented by the generated proxy beside it.
namespace JallaTro.ServiceReference1
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace = "http://telvenex.com", ConfigurationName = "ServiceReference1.ValidateLicenseSvcSoap")]
    public interface ValidateLicenseSvcSoap
    {
        [System.ServiceModel.OperationContractAttribute(Action = "http://telvenex.com/ValidateLicense", ReplyAction = "*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults = true)]
        System.Data.DataTable ValidateLicense(string contractId);

        [System.ServiceModel.OperationContractAttribute(Action = "http://telvenex.com/ValidateLicense", ReplyAction = "*")]
        System.Threading.Tasks.Task<System.Data.DataTable> ValidateLicenseAsync(string contractId);
    }
}
