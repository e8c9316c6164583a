/*
 * Declares the login contract and its client. getAuth sends an id, a password and a message
 * language, and returns a Login whose authToken and depot fields are read from the element named
 * return.
 */
namespace NorveTor.DPDLoginServiceV2_0 {
    using System.ServiceModel;
    using System.Xml.Serialization;

    // Service reference of the DPD LoginService 2.0 (only what DPDLoginService uses).

    [XmlType(Namespace = "http://dpd.com/common/service/types/LoginService/2.0")]
    public class Login {
        public string authToken;
        public string depot;
    }

    [ServiceContract(Namespace = "http://dpd.com/common/service/LoginService/2.0", ConfigurationName = "DPDLoginServiceV2_0.LoginService")]
    public interface LoginService {

        [OperationContract(Action = "http://dpd.com/common/service/LoginService/2.0/getAuth", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        [return: MessageParameter(Name = "return")]
        Login getAuth(string delisId, string password, string messageLanguage);
    }

    /// <summary>
    /// The parameterless constructor takes the endpoint from the configuration entry named by the
    /// contract's ConfigurationName, and getAuth forwards straight to the ClientBase channel.
    /// </summary>
    public class LoginServiceClient : ClientBase<LoginService>, LoginService {

        public LoginServiceClient() {
        }

        public Login getAuth(string delisId, string password, string messageLanguage) {
            return base.Channel.getAuth(delisId, password, messageLanguage);
        }
    }
}
