using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace PelbeZo.Model
{
    /// <summary>
    /// Newtonsoft.Json honours these contract attributes. ToJson therefore writes only the
    /// DataMember properties, under their snake_case names, and leaves out any that are null.
    /// </summary>
    [DataContract]
    public class MeldeZaConfigurations :  IEquatable<MeldeZaConfigurations>, IValidatableObject
    {
        
        /// <summary>
        /// Every argument defaults to null. The setters are private, so outside code can set values
        /// only here.
        /// </summary>
        public MeldeZaConfigurations(string ishop = null, string payment_id = null, string shipping_cost_id = null, string accepted_cancellation_reasons = null)
        {

            this.IShop = ishop;
            this.PaymentId = payment_id;
            this.ShippingCostId = shipping_cost_id;
            this.AcceptedCancellationReasons = accepted_cancellation_reasons;
        }
        
        /// <summary>
        /// Gets or Sets Ishop
        /// </summary>
        [DataMember(Name="ishop", EmitDefaultValue=false)]
        public string IShop { get; private set; }

        /// <summary>
        /// Gets or Sets PaymentId
        /// </summary>
        [DataMember(Name="payment_id", EmitDefaultValue=false)]
        public string PaymentId { get; private set; }

        /// <summary>
        /// Gets or Sets ShippingCostId
        /// </summary>
        [DataMember(Name="shipping_cost_id", EmitDefaultValue=false)]
        public string ShippingCostId { get; private set; }

        /// <summary>
        /// Gets or Sets AcceptedCancellationReasons
        /// </summary>
        [DataMember(Name="accepted_cancellation_reasons", EmitDefaultValue=false)]
        public string AcceptedCancellationReasons { get; private set; }

        public List<string> getAcceptedCancellationReasonsList()
        {
            List<string> reasons = new List<string>();
            // Null gives an empty list rather than null. Each call returns a new list.
            if (AcceptedCancellationReasons != null)
            {
                // Splits on commas only, dropping empty entries but keeping duplicates and spaces.
                // "fraud,,out_of_stock," gives "fraud" and "out_of_stock", while "fraud,
                // out_of_stock" gives "fraud" and " out_of_stock".
                reasons = new List<string>(AcceptedCancellationReasons.Split(new char[]{','}, StringSplitOptions.RemoveEmptyEntries));
            }
            return reasons;
        }

        /// <summary>
        /// Returns the string presentation of the object
        /// </summary>
        /// <returns>String presentation of the object</returns>
        public override string ToString()
        {
            var sb = new StringBuilder();
            sb.Append("class MeldeZaConfigurations {\n");
            // A null property appends nothing, so it shows as an empty value after its label.
            sb.Append("  IShop: ").Append(IShop).Append("\n");
            sb.Append("  PaymentId: ").Append(PaymentId).Append("\n");
            sb.Append("  ShippingCostId: ").Append(ShippingCostId).Append("\n");
            sb.Append("  AcceptedCancellationReasons: ").Append(AcceptedCancellationReasons).Append("\n");
            sb.Append("}\n");
            return sb.ToString();
        }
  
        /// <summary>
        /// Returns the JSON string presentation of the object
        /// </summary>
        /// <returns>JSON string presentation of the object</returns>
        public virtual string ToJson()
        {
            return JsonConvert.SerializeObject(this, Formatting.Indented);
        }

        /// <summary>
        /// Returns true if objects are equal
        /// </summary>
        /// <param name="input">Object to be compared</param>
        /// <returns>Boolean</returns>
        public override bool Equals(object input)
        {
            // Any argument that is not a MeldeZaConfigurations becomes null here and compares
            // unequal.
            return this.Equals(input as MeldeZaConfigurations);
        }

        /// <summary>
        /// Returns true if MeldeZaConfigurations instances are equal
        /// </summary>
        /// <param name="input">Instance of MeldeZaConfigurations to be compared</param>
        /// <returns>Boolean</returns>
        public bool Equals(MeldeZaConfigurations input)
        {
            if (input == null)
                return false;

            // Each property matches when both sides are null or ordinally equal, case-sensitive.
            // The reasons are compared as whole strings, so "fraud,out_of_stock" and
            // "out_of_stock,fraud" differ.
            return 
                (
                    this.IShop == input.IShop ||
                    (this.IShop != null &&
                     this.IShop.Equals(input.IShop))
                ) && 
                (
                    this.PaymentId == input.PaymentId ||
                    (this.PaymentId != null &&
                     this.PaymentId.Equals(input.PaymentId))
                ) && 
                (
                    this.ShippingCostId == input.ShippingCostId ||
                    (this.ShippingCostId != null &&
                    this.ShippingCostId.Equals(input.ShippingCostId))
                ) &&
                (
                    this.AcceptedCancellationReasons == input.AcceptedCancellationReasons ||
                        (this.AcceptedCancellationReasons != null &&
                            this.AcceptedCancellationReasons.Equals(input.AcceptedCancellationReasons))
                );
        }

        /// <summary>
        /// Gets the hash code
        /// </summary>
        /// <returns>Hash code</returns>
        public override int GetHashCode()
        {
            // Overflow wraps instead of throwing. The same four properties as in Equals are used,
            // so equal instances get equal hashes. Null properties are skipped.
            unchecked
            {
                int hashCode = 41;
                if (this.IShop != null)
                    hashCode = hashCode * 59 + this.IShop.GetHashCode();
                if (this.PaymentId != null)
                    hashCode = hashCode * 59 + this.PaymentId.GetHashCode();
                if (this.ShippingCostId != null)
                    hashCode = hashCode * 59 + this.ShippingCostId.GetHashCode();
                if (this.AcceptedCancellationReasons != null)
                    hashCode = hashCode * 59 + this.AcceptedCancellationReasons.GetHashCode();
                return hashCode;
            }
        }

        /// <summary>
        /// To validate all properties of the instance
        /// </summary>
        /// <param name="validationContext">Validation context</param>
        /// <returns>Validation Result</returns>
        IEnumerable<System.ComponentModel.DataAnnotations.ValidationResult> IValidatableObject.Validate(ValidationContext validationContext)
        {
            // No rules are checked, so every instance passes validation, whatever its reason
            // codes.
            yield break;
        }
    }
}
