using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    /// <summary>
    /// Model for rate planes
    /// </summary>
    public class RatePlaneModel
    {
        /// <summary>
        /// Current ID
        /// </summary>
        public int ID { get; set; }

        /// <summary>
        /// Current foreign service id
        /// </summary>
        public int ServicesInclude { get; set; }

        /// <summary>
        /// Current amount of subscribers which uses the rateplane
        /// </summary>
        public int Subscribers { get; set; }

        /// <summary>
        /// Get or set service name
        /// </summary>
        [DataType(DataType.Text)]
        [MaxLength(150)]
        [Required]
        public string Name { get; set; }

        /// <summary>
        /// Get or set description
        /// </summary>
        [DataType(DataType.MultilineText)]
        [MaxLength(250)]
        public string Description { get; set; }

        /// <summary>
        /// Get or set additional attribute
        /// </summary>
        [DataType(DataType.Text)]
        [MaxLength(200)]
        public string Attribute { get; set; }

        /// <summary>
        /// Get ir set additional services associated with the rate plane
        /// </summary>
        public List<RatePlaneServiceModel> Services { get; set; }
    }

    /// <summary>
    /// Model associated with a singler service
    /// </summary>
    public class RatePlaneServiceModel
    {
        /// <summary>
        /// Unique identifier
        /// </summary>
        public int ID { get; set; }

        /// <summary>
        /// Get or set rate plane id
        /// </summary>
        public int PlaneID { get; set; }

        /// <summary>
        /// Get or set service id
        /// </summary>
        public int ServiceID { get; set; }

        /// <summary>
        /// Custom service name
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Date from which the service is applied
        /// </summary>
        public DateTime? From { get; set; }

        /// <summary>
        /// Date till which the service is applied
        /// </summary>
        public DateTime? To { get; set; }

        /// <summary>
        /// Get or set service description
        /// </summary>
        [DataType(DataType.Text)]
        [MaxLength(200)]
        public string Description { get; set; }

        /// <summary>
        /// Get or set the service price
        /// </summary>
        [DataType(DataType.Currency)]
        public decimal Amount { get; set; }
    }
}
