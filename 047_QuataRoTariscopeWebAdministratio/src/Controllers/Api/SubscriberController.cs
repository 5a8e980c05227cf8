using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Tariscope.DAL;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Models;
using System;
using System.Collections.Generic;
using Microsoft.Data.SqlClient;
using System.Linq;
using System.Reflection;
using Microsoft.AspNetCore.Http;
using QuataRo.Tariscope.WebAdministration.Models.Api;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Api
{
    /// <summary>
    /// Every route in this controller sits under api/subscriber, and each action is tagged with an
    /// Api name that the base controller may use to match permissions.
    /// </summary>
    [Route("api/[controller]")]
    public class SubscriberController:BaseApiController
    {
        public SubscriberController(IHttpContextAccessor contextAccessor) : base(contextAccessor) { }

        #region Get
        /// <summary>
        /// Subscriber - Get a subscriber model object.
        /// </summary>
        /// <param name="id">Identifier of a subscriber.</param>
        /// <param name="email">Email of a subscriber.</param>
        /// <returns>Subscriber model.</returns>
        /// <remarks>
        /// Sample request:
        ///
        ///    GET /subscriber/get?id={id}?email={email}
        ///
        /// </remarks>
        /// <response code="200">If the request was successful, returns a subscriber object with defined identifier or email</response>
        /// <response code="400">If an error occured during the request process</response>
        [Api("subscriber.get")]
        [HttpGet("get")]
        public IActionResult Get(int id, string email)
        {
            if (id <= 0 && string.IsNullOrWhiteSpace(email))
                return BadRequest("Unable to get subscriber, you must provide an id or email argument.");
            // A positive id takes precedence, so the email is ignored whenever one is given. For
            // example, id=5 with any email looks up subscriber 5 only.
            Models.Api.Subscriber subscriber = (id > 0 ? GetAbonentID(id) : GetAbonentEmail(email));
            if (subscriber == null)
                return BadRequest("Subscriber with " + (id > 0 ? "ID (" + id + ")" : "Email (" + email + ")") + " not found");
            return Ok(subscriber);
        }

        /// <summary>
        /// Subscriber - Get a subscriber model object with specified output type.
        /// </summary>
        /// <param name="id">Identifier of a subscriber.</param>
        /// <param name="email">Email of a subscriber.</param>
        /// <param name="type">JSON - 0 XML - 1</param>
        /// <returns>Subscriber model.</returns>
        /// <remarks>
        /// Sample request:
        ///
        ///    GET /subscriber/get/{type}?id={id}?email={email}
        ///
        /// </remarks>
        /// <response code="200">If the request was successful, returns a subscriber object with defined identifier or email</response>
        /// <response code="400">If an error occured during the request process</response>
        [Api("subscriber.get")]
        [HttpGet("get/{type}")]
        public IActionResult Get(int id, string email, OutputType type = OutputType.json)
        {
            if (id <= 0 && string.IsNullOrWhiteSpace(email))
                return BadRequest("Unable to get subscriber, you must provide an id or email argument.");
            Models.Api.Subscriber subscriber = (id > 0 ? GetAbonentID(id) : GetAbonentEmail(email));
            if (subscriber == null)
                return BadRequest("Subscriber with " + (id > 0 ? "ID (" + id + ")" : "Email (" + email + ")") + " not found");
            // Only XML is handled specially, and every other OutputType value falls through to the
            // default JSON result.
            switch (type)
            {
                case OutputType.xml:
                    // The XML string is wrapped in Ok, so it goes out as a string value and not as
                    // the subscriber object.
                    return Ok(Serializer.ToXml(subscriber));
            }
            return Ok(subscriber);
        }

        /// <summary>
        /// NonAction keeps MVC from routing this helper, though being private already keeps it from
        /// being exposed.
        /// </summary>
        [NonAction]
        private Models.Api.Subscriber GetAbonentID(int ID)
        {
            // Each lookup opens and disposes its own connection. A single request may therefore
            // open several connections in turn.
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                Abonent AbModel = Abonents.Instance(connection).Details(ID);
                // A null Details result passes through as null, and the caller turns that into the
                // not-found response.
                return AbModel?.ToApiModel();
            }
        }

        [NonAction]
        private Models.Api.Subscriber GetAbonentEmail(string Email)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                Abonent AbModel = Abonents.Instance(connection).Details(Email);
                return AbModel?.ToApiModel();
            }
        }
        #endregion


        #region Create
        /// <summary>
        /// Subscriber - Create a subscriber with the specified parameters
        /// </summary>
        /// <param name="fullname">Full name of the subscriber</param>
        /// <param name="departmentid">The identifier of department</param>
        /// <param name="subscribertype">Type of the subscriber (0 to 4)</param>
        /// <returns>An information of created subscriber.</returns>
        /// <remarks>
        /// Sample request:
        ///
        ///      POST /subscriber/create?fullname={string}&departmentid={number}&subscribertype={number}
        ///
        /// </remarks>
        /// <response code="200">If the request was successful, returns a subscriber object that has been created.</response>
        /// <response code="400">A bad request has been submitted, check the input data (fullname, departmentid) and try again.</response>
        [Api("subscriber.create")]
        [HttpPost("create")]
        public IActionResult Create(string fullname, int departmentid, int subscribertype,
            string connectiondate, string contractnumber, string contractdate, string accountnumber,
            string personalcode, string edrpou, string taxcode, string bankcode, string bankname, string bankaccount,
            int rateplanid, OutputType type = OutputType.json)
        {
            // An empty name is rejected, but a name of only spaces passes this check.
            if (fullname == null || fullname.Length == 0)
                return BadRequest("Subscriber's name was not specified or specified incorrect.");
            // Zero passes the sign check, so department 0 is accepted only if that row exists.
            if (departmentid < 0 || !IsDepartmentExist(departmentid))
                return BadRequest("Invalid format of the department ID or it is absent in DB.");
            if (subscribertype < 0 || subscribertype > 4)
                return BadRequest("Invalid type of the subscriber. It must be from 0 to 4.");
            DateTime dtime;
            // The parsed value is thrown away. The date strings are only validated here and are
            // passed on unchanged as text.
            if (!DateTime.TryParse(connectiondate, out dtime))
                return BadRequest("Invalid format of the connection date");
            if (!DateTime.TryParse(contractdate, out dtime))
                return BadRequest("Invalid format of the contract date");
            // Accountnumber is not checked or defaulted, so it may reach CreateSubscriber as null,
            // unlike the optional codes below.
            if (contractnumber == null || contractnumber.Length == 0)
                return BadRequest("Invalid contract's number");
            // The optional banking and identity fields are normalised to empty strings, so null
            // never reaches CreateSubscriber.
            if (personalcode == null) personalcode = "";
            if (edrpou == null) edrpou = "";
            if (taxcode == null) taxcode = "";
            if (bankcode == null) bankcode = "";
            if (bankname == null) bankname = "";
            if (bankaccount == null) bankaccount = "";
            if (rateplanid < 0 || !IsPlanExist(rateplanid))
                return BadRequest("Invalid value of the rate plan ID");
            SubscriberResponse response = new SubscriberResponse();
            try
            {
                // The department's node is looked up here, at creation time. This stays safe only
                // because IsDepartmentExist has already confirmed that the department exists.
                response = response.CreateSubscriber(fullname, departmentid, subscribertype,
                    connectiondate, contractnumber, contractdate, accountnumber,
                    personalcode, edrpou, taxcode, bankcode, bankname, bankaccount,
                    rateplanid, GetNodeID(departmentid));
                // An id of 0 is taken to mean nothing was inserted.
                if (response.id == 0) return BadRequest("Subscriber have not be created.");
                // The response is serialized to a JSON string in advance. The type parameter is
                // never consulted, so XML is never produced here.
                return Ok(JsonConvert.SerializeObject(response, Formatting.Indented));
            }
            catch { return BadRequest("An error occurred while creating the subscriber."); }
        }
        #endregion


        #region DN addition
        /// <summary>
        /// Subscriber - Add a new phone number to subscriber
        /// </summary>
        /// <param name="DN">Phone number</param>
        /// <param name="description">Description</param>
        /// <param name="SubscriberId">Subscriber ID</param>
        /// <param name="pbxid">PBX of the subscriber</param>
        /// <param name="fromdate">DN creating date</param>
        /// <returns>An information of the DNaddition.</returns>
        /// <remarks>
        /// Sample request:
        ///
        ///      POST /subscriber/dnadd?SubscriberId={id}?DN={number}?
        ///                                     description={string}?fromdate={datetime}?pbxid={id}
        ///
        /// </remarks>
        /// <response code="200">If the request was successful, returns a DNaddition object with described parameters.</response>
        /// <response code="400">A bad request has been submitted, check the input data (DN, SubscriberID) and try again.</response>
        [Api("subscriber.dnadd")]
        [HttpPost("dnadd")]
        public IActionResult Dnadd(int SubscriberId, string DN, string description, string fromdate, int pbxid, OutputType type = OutputType.json)
        {
            if (SubscriberId < 0 || !IsAbonentExist(SubscriberId))
                return BadRequest($"Subscriber with ID = {SubscriberId} was not found");
            // The DN must parse as a long, which rules out signs other than a leading minus,
            // spaces inside and letters. It is still stored as the original string, so leading
            // zeros are kept.
            if (DN == null || DN.Length == 0 || !long.TryParse(DN, out long i))
                return BadRequest("DN was not specified or specified incorrect.");
            if (description == null) description = "";
            if (!DateTime.TryParse(fromdate, out DateTime dtime))
                return BadRequest("Invalid format of the first date");
            if (pbxid < 0 || !IsPBXExist(pbxid))
                return BadRequest($"PBX with ID = {pbxid} was not found");

            // These fields are preset before the call, but CreateDN returns the object that
            // replaces them.
            Models.Api.DNaddition response = new Models.Api.DNaddition();
            response.subscriberid = SubscriberId;
            response.dn = DN;
            response.pbxid = pbxid;

            try
            {
                response = response.CreateDN(SubscriberId, DN, description, fromdate, pbxid);
                if (response.id == 0) return BadRequest("An error occurred while adding the DN.");
                // As in Create, the output is always a JSON string whatever type is requested.
                return Ok(JsonConvert.SerializeObject(response, Formatting.Indented));
            }
            catch { return BadRequest("An error occured when the DN was created."); }
        }
        #endregion


        #region List
        /// <summary>
        /// Subscriber - Get a list of subscribers that corresponds to specific department.
        /// </summary>
        /// <param name="id">Identifier of a department.</param>
        /// <returns>Subscriber model.</returns>
        /// <remarks>
        /// Sample request:
        ///
        ///    GET /subscriber/list/department?id={id}
        ///
        /// </remarks>
        /// <response code="200">If the request was successful, returns a list of subscribers that corresponds to specific department.</response>
        /// <response code="400">If an error occurred during the request process.</response>
        [Api("subscriber.list.department")]
        [HttpGet("list/department")]
        public IActionResult ListDepartment(int id, int skip = 0, int take = 10)
        {
            // Skip and take are not range-checked. A negative value reaches the OFFSET and FETCH
            // clauses and fails in SQL Server, and that error is not caught here.
            if (id <= 0)
                return BadRequest("Unable to get the subscribers, you must provide an id of department.");
            List<Models.Api.Subscriber> list = GetAbonentListDepartment(id, skip, take);
            return Ok(list);
        }

        /// <summary>
        /// Subscriber - Get a list of subscribers that corresponds to specific department with specified output type.
        /// </summary>
        /// <param name="id">Identifier of a department.</param>
        /// <param name="type">JSON - 0 XML - 1.</param>
        /// <returns>Subscriber model.</returns>
        /// <remarks>
        /// Sample request:
        ///
        ///    GET /subscriber/list/department/{type}?id={id}
        ///
        /// </remarks>
        /// <response code="200">If the request was successful, returns a list of subscribers that corresponds to specific department.</response>
        /// <response code="400">If an error occurred during the request process.</response>
        [Api("subscriber.list.department")]
        [HttpGet("list/department/{type}")]
        public IActionResult ListDepartment(int id, int skip = 0, int take = 10, OutputType type = OutputType.json)
        {
            if (id <= 0)
                return BadRequest("Unable to get the subscribers, you must provide an id of department.");
            List<Models.Api.Subscriber> list = GetAbonentListDepartment(id, skip, take);
            // Only XML differs, and every other value returns the list as JSON.
            switch (type)
            {
                case OutputType.xml:
                    return Ok(Serializer.ToXml<List<Models.Api.Subscriber>>(list));
            }
            return Ok(list);
        }

        [NonAction]
        private List<Models.Api.Subscriber> GetAbonentListDepartment(int ID, int Skip, int Take)
        {
            List<Models.Api.Subscriber> AbList = new();
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                // The query pages by ID, so pages stay stable between calls. For example, skip=20
                // and take=10 returns the 21st to 30th subscribers of the department by ID.
                SqlCommand cmd = MSSQL.NewQuery(connection, "SELECT * FROM ab_mc_abonents WHERE DepartmentID=" + ID + " ORDER BY ID OFFSET " + Skip + " ROWS FETCH NEXT " + Take + " ROWS ONLY", 30);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    // Each row is mapped to the API model, so the full table columns pulled in by
                    // SELECT * are not returned as they are.
                    foreach (var AbModel in MSSQL.GetList<Abonent>(reader))
                    {
                        AbList.Add(AbModel.ToApiModel());
                    }
                }
            }
            // An unknown department gives an empty list and status 200, not an error.
            return AbList;
        }
        #endregion


        #region List
        /// <summary>
        /// Subscriber - Get a list of subscribers that corresponds to specific node.
        /// </summary>
        /// <param name="id">Identifier of a node.</param>
        /// <returns>Subscriber model.</returns>
        /// <remarks>
        /// Sample request:
        ///
        ///    GET /subscriber/list/node?id={id}
        ///
        /// </remarks>
        /// <response code="200">If the request was successful, returns a list of subscribers that corresponds to specific node.</response>
        /// <response code="400">If an error occurred during the request process.</response>
        [Api("subscriber.list.node")]
        [HttpGet("list/node")]
        public IActionResult ListNode(int id, int skip = 0, int take = 10)
        {
            // Skip and take are not range-checked. A negative value is rejected by SQL Server at
            // run time.
            if (id <= 0)
                return BadRequest("Unable to get the subscribers, you must provide an id of node.");
            List<Models.Api.Subscriber> list = GetAbonentListNode(id, skip, take);
            return Ok(list);
        }

        /// <summary>
        /// Subscriber - Get a list of subscribers that corresponds to specific node with specified output type.
        /// </summary>
        /// <param name="id">Identifier of a node.</param>
        /// <param name="type">JSON - 0 XML - 1.</param>
        /// <returns>Subscriber model.</returns>
        /// <remarks>
        /// Sample request:
        ///
        ///    GET /subscriber/list/node/{type}?id={id}
        ///
        /// </remarks>
        /// <response code="200">If the request was successful, returns a list of subscribers that corresponds to specific node.</response>
        /// <response code="400">If an error occurred during the request process.</response>
        [Api("subscriber.list.node")]
        [HttpGet("list/node/{type}")]
        public IActionResult ListNode(int id, int skip = 0, int take = 10, OutputType type = OutputType.json)
        {
            if (id <= 0)
                return BadRequest("Unable to get the subscribers, you must provide an id of node.");
            List<Models.Api.Subscriber> list = GetAbonentListNode(id, skip, take);
            switch (type)
            {
                case OutputType.xml:
                    return Ok(Serializer.ToXml<List<Models.Api.Subscriber>>(list));
            }
            return Ok(list);
        }

        [NonAction]
        private List<Models.Api.Subscriber> GetAbonentListNode(int ID, int Skip, int Take)
        {
            List<Models.Api.Subscriber> AbList = new();
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                // The query works the same way as the department list, but filters on NodeID. An
                // unknown node yields an empty list.
                SqlCommand cmd = MSSQL.NewQuery(connection, "SELECT * FROM ab_mc_abonents WHERE NodeID=" + ID + " ORDER BY ID OFFSET " + Skip + " ROWS FETCH NEXT " + Take + " ROWS ONLY", 30);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    foreach (var AbModel in MSSQL.GetList<Abonent>(reader))
                    {
                        AbList.Add(AbModel.ToApiModel());
                    }
                }
            }
            return AbList;
        }
        #endregion


        #region Update
        /// <summary>
        /// Subscriber - Update a subscriber with sent JSON model
        /// </summary>
        /// <param name="model">Field update of the subscriber</param>
        /// <returns>Confirmation of the success.</returns>
        /// <remarks>
        /// Sample request:
        ///
        ///    POST /subscriber/update?model={Json}
        ///
        /// </remarks>
        /// <response code="200">If the request was successful, returns a object that required the result of the operation, 
        /// success is True or False to descripe the result of operation</response>
        /// <response code="400">A bad request has been submitted, check the input data (model) and try again.</response>
        [Api("subscriber.update")]
        [HttpPost("update")]
        public IActionResult Update([FromBody] UpdateAbonentModel model)
        {
            if (model == null) return BadRequest("Request does not cointain the body.");
            if (!IsAbonentExist(model.subscriber_id))
                return BadRequest($"Unable to update subscriber with id ({model.subscriber_id}). Subscriber not found.");
            // The field name must match a public property of the API Subscriber model, and the
            // match is case-sensitive. That same name is then used as the key for SaveChanges.
            if (typeof(Models.Api.Subscriber).GetProperties().FirstOrDefault(x => x.Name == model.field_name) == null)
                return BadRequest("Unable to update subscriber field with name (" + model.field_name + ")");
            // The new value is passed on unconverted. Success is reported whenever SaveChanges
            // returns without throwing.
            UpdateAbonent(model);
            return Ok(new ResultModel
            {
                success = true
            });
        }

        /// <summary>
        /// Subscriber - Update a subscriber with sent JSON model with specified type
        /// </summary>
        /// <param name="model">Field update of the subscriber</param>
        /// <param name="type">JSON - 0 XML - 1</param>
        /// <returns>Confirmation of the success.</returns>
        /// <remarks>
        /// Sample request:
        ///
        ///    POST /subscriber/update/{type}?model={Json}
        ///
        /// </remarks>
        /// <response code="200">If the request was successful, returns a object that required the result of the operation, 
        /// success is True or False to descripe the result of operation</response>
        /// <response code="400">A bad request has been submitted, check the input data (model) and try again.</response>
        [Api("subscriber.update")]
        [HttpPost("update/{type}")]
        public IActionResult Update([FromBody] UpdateAbonentModel model, OutputType type = OutputType.json)
        {
            if (model == null) return BadRequest("Request does not cointain the body.");
            if (!IsAbonentExist(model.subscriber_id))
                return BadRequest($"Unable to update subscriber with id ({model.subscriber_id}). Subscriber not found.");
            // The same property-name rule applies as in the plain Update.
            if (typeof(Models.Api.Subscriber).GetProperties().FirstOrDefault(x => x.Name == model.field_name) == null)
                return BadRequest("Unable to update subscriber field with name (" + model.field_name + ")");
            UpdateAbonent(model);
            switch (type)
            {
                case OutputType.xml:
                    return Ok(Serializer.ToXml(new ResultModel { success = true }));
            }
            return Ok(new ResultModel { success = true });
        }
        #endregion        

        #region UpdateAbonent

        [NonAction]
        private bool IsAbonentExist(int ID)
        {
            using SqlConnection connection = TariscopeSettings.Connection.GetConnection();
            // Checking existence loads the full record through Details, not just a count.
            return Abonents.Instance(connection).Details(ID) != null;
        }

        [NonAction]
        private bool IsPBXExist(int id)
        {
            using SqlConnection connection = TariscopeSettings.Connection.GetConnection();
            return PBXs.Instance(connection).Details(id) != null;
        }
        [NonAction]
        private bool IsDepartmentExist(int id)
        {
            using SqlConnection connection = TariscopeSettings.Connection.GetConnection();
            return Departments.Instance(connection).Details(id) != null;
        }
        [NonAction]
        private int GetNodeID(int id)
        {
            using SqlConnection connection = TariscopeSettings.Connection.GetConnection();
            // This throws NullReferenceException if the department is missing, so callers must
            // verify the department first.
            return Departments.Instance(connection).Details(id).NodeID;
        }
        [NonAction]
        private bool IsPlanExist(int id)
        {
            using SqlConnection connection = TariscopeSettings.Connection.GetConnection();
            return Planes.Instance(connection).Details(id) != null;
        }
        [NonAction]
        private void UpdateAbonent(UpdateAbonentModel model)
        {
            using SqlConnection connection = TariscopeSettings.Connection.GetConnection();
            // Exactly one field is updated per request, as a single-entry dictionary of field name
            // to value.
            Abonents.Instance(connection).SaveChanges(model.subscriber_id, new Dictionary<string, object>()
            {
                {
                    model.field_name, model.new_value
                }
            });
        }

        #endregion
    }
}
