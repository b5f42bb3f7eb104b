/*
 * Sends a part's job and per-setup task instructions to a REST service and uploads each one's
 * image and setup sheet. GetTenants and GetWorkStations fill static lists first: tenant_ID goes
 * into every request header and body, and workstation_idx picks the station each task recommends.
 * An instance holds the part, stock and setups; CreateJob posts the job and stores the returned id
 * in JobId. CreateTasks must follow, since every task body references that job id; the returned
 * task ids are stored on the setups and used as entity ids for their uploads. Each upload is two
 * steps: a GET that returns a target URL, then a PUT of the file through HttpClient.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Web.Script.Serialization;
using RestSharp;
using System.Net.Http;
using System.IO;
using System.Net;

namespace ProjectCyreren
{
  public class ProjectCyrerenClient
  {
    // The service's base address: the setting FP_BASE_URL where it is set, else the service's own.
    private static string base_url => Environment.GetEnvironmentVariable("FP_BASE_URL") ?? "https://developer.api.autodesk.com/factoryproduction/v1";
    private static string member_url => base_url + "/member";
    private static string job_url => base_url + "/jobinstructions";
    private static string batch_task_url => base_url + "/batch/taskinstructions";
    private static string task_url => base_url + "/taskinstructions";
    private static string wks_url => base_url + "/workstations";
    private static string upload_url => base_url + "/uploadserver";
    /// <summary>
    /// One serializer is shared by every static and instance member, both for writing request
    /// bodies and for parsing responses into nested dictionaries and object arrays.
    /// </summary>
    private static JavaScriptSerializer json = new JavaScriptSerializer();

    /// <summary>
    /// Sent as the X-DMG-FP-TENANT header on every request and as tenantId in each body; GetTenants
    /// sets it to the first tenant name it reads.
    /// </summary>
    public static string tenant_ID = "";
    public static List<string> tenant_IDs = new List<string>();

    /// <summary>
    /// Indexes workstation_IDs and workstation_names together, which GetWorkStations fills in step
    /// so one index gives a station's id and its name; -1 means none is selected.
    /// </summary>
    public static int workstation_idx = -1;
    public static List<string> workstation_IDs = new List<string>();
    public static List<string> workstation_names = new List<string>();

    private FcPartData fc_part;
    private FcStockData fc_stock;
    private List<FcSetupData> fc_setups;
    /// <summary>
    /// Server id of the created job; it stays 0 until CreateJob succeeds, and DeleteJob treats 0 as
    /// no job. TaskInstructions copies it into each task's job relationship.
    /// </summary>
    private int job_id;
    public int JobId
    {
      get { return job_id; }
      set { job_id = value; }
    }

    public ProjectCyrerenClient(FcPartData fc_part, FcStockData fc_stock, List<FcSetupData> fc_setups)
    {
      this.fc_part = fc_part;
      this.fc_stock = fc_stock;
      this.fc_setups = fc_setups;
    }
    /// <summary>
    /// Only a 201 Created response goes on: the id is parsed into JobId, then the document image is
    /// uploaded as the job's primary image and the setup sheet HTML as a document, both under the
    /// job id. Any other status does nothing and leaves JobId unchanged.
    /// </summary>
    public void CreateJob()
    {
      IRestResponse resp = SendPostRequest(job_url, json.Serialize(JobInstructions()));
      if (resp.StatusCode == HttpStatusCode.Created)
      {
        GetJobIdJS(resp.Content);
        if (File.Exists(DalvoVel.SSUtil.GetDocumentImagePath()))
            FileUpload(JobId.ToString(), DalvoVel.SSUtil.GetDocumentImagePath(), true);
        else
            MessageBox.Show("No document image file");

        if (File.Exists(DalvoVel.SSUtil.GetSetupSheetHTMLPath()))
            FileUpload(JobId.ToString(), DalvoVel.SSUtil.GetSetupSheetHTMLPath(), false);
        else
            MessageBox.Show("No setup sheet html file");
      }
    }

    public void DeleteJob()
    {
      // A job counts as deleted only on 204 No Content; JobId keeps its value afterwards either
      // way.
      if (JobId != 0)
      {
        string url = job_url + "/" + JobId;
        IRestResponse resp = SendDeleteRequest(url);
        if (resp.StatusCode == HttpStatusCode.NoContent)
        {
          MessageBox.Show("Job instructions " + JobId.ToString() + " deleted");
        }
      }
    }

    public static void GetTenants()
    {
      // Both values are cleared before the request, so a failed call leaves no tenant from an
      // earlier load.
      tenant_IDs.Clear();
      tenant_ID = "";
      try
      {
        IRestResponse resp = SendGetRequest(member_url);
        Dictionary<string, object> dres = json.DeserializeObject(resp.Content) as Dictionary<string, object>;
        // The tenant list is read from data.attributes.tenants, keeping each tenant's name. Any
        // failure is swallowed by the empty catch, including an empty list where tenant_IDs[0]
        // throws. In that case tenant_ID keeps its cleared value and the list may hold names read
        // before the failure.
        object[] tenants = (((dres["data"] as Dictionary<string, object>)["attributes"] as Dictionary<string, object>)["tenants"]) as object[];
        foreach (object o in tenants)
        {
          string name = (o as Dictionary<string, object>)["name"].ToString();
          tenant_IDs.Add(name);
        }
        tenant_ID = tenant_IDs[0];
      }
      catch { }
    }

    public static void GetWorkStations()
    {
      workstation_IDs.Clear();
      workstation_names.Clear();
      workstation_idx = -1;
      try
      {
        // The request carries whatever tenant_ID is set at the time, so the stations returned
        // depend on GetTenants having run first.
        IRestResponse resp = SendGetRequest(wks_url);
        Dictionary<string, object> dres = json.DeserializeObject(resp.Content) as Dictionary<string, object>;
        object[] arr = dres["data"] as object[];
        foreach (object o in arr)
        {
          Dictionary<string, object> station = o as Dictionary<string, object>;
          string id = station["id"].ToString();
          workstation_IDs.Add(id);
          string name = (station["attributes"] as Dictionary<string, object>)["name"].ToString();
          workstation_names.Add(name);
        }
        // Set only after every station has parsed; on failure or an empty list it stays -1, so
        // no workstation is selected and the dialog's Send asks for one.
        if (workstation_IDs.Count > 0) workstation_idx = 0;
      }
      catch { }
    }
    public void CreateTasks()
    {
      // Several setups go to the batch endpoint in one array body; a single setup goes to the
      // single-task endpoint. For example, three setups post {"data": [t1, t2, t3]} to the batch
      // URL.
      string url = (fc_setups.Count > 1) ? batch_task_url : task_url;
      IRestResponse resp = SendPostRequest(url, TaskInstructions());
      if (resp.StatusCode == HttpStatusCode.Created)
      {
        // Task ids must be stored before the uploads, because each setup's files are uploaded
        // under its own task id.
        GetTaskIds (resp.Content);
        foreach (FcSetupData fc_setup in fc_setups)
        {
          // Upload any image or sheet files
          if (File.Exists(fc_setup.ImageFile))
            FileUpload (fc_setup.ProjectCyreren.ToString(),fc_setup.ImageFile,true);
          else
            MessageBox.Show("No setup image file: " + fc_setup.ImageFile);

          if (File.Exists(fc_setup.SetupSheet))
            FileUpload (fc_setup.ProjectCyreren.ToString(), fc_setup.SetupSheet, false);
          else
            MessageBox.Show("No setup sheet file: " + fc_setup.SetupSheet);
        }
      }
    }
    private IRestResponse SendPostRequest(string url, string json_str)
    {
      // A new RestClient is built for each call. ClearHandlers leaves the response as raw Content,
      // which this class parses itself with JavaScriptSerializer.
      var client = new RestClient(url);
      var request = new RestRequest(Method.POST);
      SetRequestData(request, json_str);
      client.ClearHandlers();
      return client.Execute(request);
    }
    private IRestResponse SendDeleteRequest(string url)
    {
      var client = new RestClient(url);
      var request = new RestRequest(Method.DELETE);
      AddCommonHeaders(request);
      client.ClearHandlers();
      return client.Execute(request);
    }
    private static IRestResponse SendGetRequest(string url)
    {
      var client = new RestClient(url);
      var request = new RestRequest(Method.GET);
      AddCommonHeaders(request);
      client.ClearHandlers();
      return client.Execute(request);
    }
    private IRestResponse SendUploadServerRequest(string url, string ent_id, string fname, bool image)
    {
      var client = new RestClient(url);
      // Asks the upload server for a target URL. The fileType is SYSTEM_PRIMARY_IMAGE for images
      // and DOCUMENT otherwise, and entityId is the job or task id the file belongs to.
      var request = new RestRequest(Method.GET);
      AddCommonHeaders(request);
      request.AddQueryParameter("entityId", ent_id);
      if (image)
        request.AddQueryParameter("fileType", "SYSTEM_PRIMARY_IMAGE");
      else
        request.AddQueryParameter("fileType", "DOCUMENT");
      request.AddQueryParameter("fileName", fname);
      client.ClearHandlers();
      return client.Execute(request);
    }
    // The file upload uses the lower level HttpClient class for the PUT request
    // instead of RestSharp.
    private async void PutUploadHC (string url, string fname, string full_path, bool image)
    {
      // The method is async void, so FileUpload returns before the PUT finishes and sees neither
      // its response nor its exceptions. BaseAddress holds the full upload URL, so a PUT to an
      // empty relative path targets it as given.
      HttpClient hc = new HttpClient();
      hc.BaseAddress = new Uri(url);
      StreamContent sc = AddUploadHeadersHC(hc, fname, full_path, image);
      var response = await hc.PutAsync("", sc);
      // Disposing the content also closes the file stream it owns, which AddUploadHeadersHC
      // opened.
      sc.Dispose();
      return;
    }
    private JobInstBodyJS JobInstructions()
    {
      JobInstBodyJS data_item = new JobInstBodyJS(tenant_ID, fc_part.PartName, fc_part.Comments);
      return data_item;
    }
    private string TaskInstructions()
    {
      // The body is assembled as a string. With one setup, TaskInstBodyJS gives {"data":{...}};
      // with several, the array wrapper is written by hand and items are joined by ", ". For
      // example, two setups give { "data": [t1, t2] }.
      string string_item = (fc_setups.Count > 1) ? "{ \"data\": [" : "";
      foreach (FcSetupData sd in fc_setups)
      {
        string descr_path = sd.SetupDescr;
        // A setup's description is the text of the file at SetupDescr when that file exists,
        // otherwise empty.
        string descr = "";
        if (File.Exists(descr_path))
          descr = File.ReadAllText(descr_path);

        // This indexer requires workstation_idx to be a valid index; at -1 it throws, and nothing
        // here catches that. Every task gets the same station and the current job_id.
        TaskInstJS task_item = new TaskInstJS(tenant_ID,sd.Name,sd.Time,sd.SeqNumber,job_id,workstation_IDs[workstation_idx],descr);
        // IndexOf compares FcSetupData by reference, since the class does not override Equals, so
        // only the first list entry takes this branch.
        if (fc_setups.IndexOf(sd) == 0)
        { // first item
          if (fc_setups.Count == 1)
          {
            TaskInstBodyJS td = new TaskInstBodyJS(task_item);
            string_item = json.Serialize(td);
          }
          else
          {
            string_item = string_item + json.Serialize(task_item);
          }
        }
        else
        {
          string_item = string_item + ", " + json.Serialize(task_item);
        }
      }
      if (fc_setups.Count > 1) string_item = string_item + "] }";
      return string_item;
    }
    public void ShowJSON ()
    {
      // Shows both request bodies without sending them; building the task body still reads
      // description files and needs a valid workstation_idx.
      JobInstBodyJS data_item = JobInstructions();
      MessageBox.Show(json.Serialize(data_item));

      string task_string = TaskInstructions();
      MessageBox.Show(task_string);
    }
    private void SetRequestData (RestRequest request, string req_body)
    {
      AddCommonHeaders(request);
      request.AddParameter("application/vnd.api+json", req_body, ParameterType.RequestBody);
    }

    private static void AddCommonHeaders (RestRequest request)
    {
      // Every request fetches a fresh bearer token through AdwsAuthentication.GetToken, so
      // AdwsAuthentication.Initialize must have run before any call here. GET and DELETE requests
      // also carry the JSON-API content type.
      request.AddHeader("content-type", "application/vnd.api+json");
      request.AddHeader("authorization", "Bearer " + AdwsAuthentication.GetToken());
      request.AddHeader("X-DMG-FP-TENANT", tenant_ID);
    }

    private StreamContent AddUploadHeadersHC (HttpClient hc, string fname, string full_path, bool image)
    {
      // The file is opened with FileMode.Open, which throws if it is missing; callers check
      // File.Exists first. The StreamContent owns the stream from here.
      StreamContent sc = new StreamContent(new FileStream(full_path, FileMode.Open));
      hc.DefaultRequestHeaders.TryAddWithoutValidation("cache-control", "no-cache");
      if (image)
      {
        hc.DefaultRequestHeaders.TryAddWithoutValidation("content-type", "image/png");
        // The type set on sc.Headers is the one attached to the uploaded body: PNG for images,
        // HTML for sheets.
        sc.Headers.TryAddWithoutValidation("content-type", "image/png");
      }
      else
      {
        hc.DefaultRequestHeaders.TryAddWithoutValidation("content-type", "text/html");
        sc.Headers.TryAddWithoutValidation("content-type", "text/html");
      }
      hc.DefaultRequestHeaders.TryAddWithoutValidation("Content-Disposition", "inline");
      sc.Headers.TryAddWithoutValidation("Content-Disposition", "inline");
      return sc;
    }

    private void GetJobIdJS (string json_response)
    {
      // The job id is read from data.id. Convert.ToInt32 accepts either a numeric string or a
      // number, so "123" gives 123.
      Dictionary<string, object> dres = json.DeserializeObject(json_response) as Dictionary<string, object>;
      Dictionary<string, object> id_obj = dres["data"] as Dictionary<string, object>;
      JobId = Convert.ToInt32 (id_obj["id"]);
    }
    private void GetTaskIds (string json_response)
    {
      // Batch ids are assigned to setups by position, so the response order must match the posted
      // order. When the counts differ, no setup gets an id and each keeps its earlier value.
      if (fc_setups.Count > 1)
      {
        IdListJS json_data = (IdListJS) json.Deserialize (json_response, typeof(IdListJS));
        if (json_data.data.Count == fc_setups.Count)
        {
          for (int i = 0; i < json_data.data.Count; i++ )
            fc_setups[i].ProjectCyreren = Convert.ToInt32 (json_data.data[i].id);
        }
      }
      else
      {
        // A single-task response has data as one object, not a list, so it needs the separate
        // SingleIdAttr shape.
        SingleIdAttr json_resp = json.Deserialize<SingleIdAttr>(json_response);
        fc_setups[0].ProjectCyreren = Convert.ToInt32 (json_resp.data.id);
      }
    }
    private string GetUploadUrlJS (string json_response)
    {
      Dictionary<string, object> dres = json.DeserializeObject(json_response) as Dictionary<string, object>;
      // The signed target for the PUT is read from data.attributes.uploadUrl.
      string url = (((dres["data"] as Dictionary<string, object>)["attributes"] as Dictionary<string, object>)["uploadUrl"]).ToString();
      return url;
    }
    public void FileUpload (string ent_id, string file_path, bool image)
    {
      string fname = null;
      // The image name includes the entity id, for example ent_id "42" gives fc_42.png; every
      // sheet is named setup_sheet.html and is told apart only by its entityId.
      if (image == true)
         fname = "fc_" + ent_id + ".png";
      else
         fname = "setup_sheet.html";

      IRestResponse resp = SendUploadServerRequest(upload_url, ent_id, fname, image);
      // The PUT is attempted only when the URL request returns 200 OK; otherwise the file is
      // skipped silently.
      if (resp.StatusCode == HttpStatusCode.OK)
      {
        string upload_url = GetUploadUrlJS(resp.Content);
        PutUploadHC (upload_url, fname, file_path, image);
      }
    }
    public void TestDeserialize()
    {
      // Checks that a two-item id list parses into IdListJS by showing each id in turn.
      string test_str = "{\"data\": [{\"id\": \"1\", \"name\": \"foo\"}, {\"id\": \"2\", \"name\": \"bar\"}]}";
      IdListJS json_data = (IdListJS) json.Deserialize(test_str, typeof(IdListJS));
      foreach (IdAttr il in json_data.data)
      {
        MessageBox.Show(il.id.ToString());
      }
    }
    public void TestUpload()
    {
      // Uploads fixed local files under a fixed entity id to exercise both upload types.
      string ent_id = "6546";
      string file_name = "tools_" + ent_id + ".html";
      IRestResponse resp = SendUploadServerRequest(upload_url, ent_id, file_name, false);
      if (resp.StatusCode == HttpStatusCode.OK)
      {
        string upload_url = GetUploadUrlJS (resp.Content);
        PutUploadHC(upload_url, file_name, "C:\\Temp\\fc_tools.html", false);
      }
      file_name = "image_" + ent_id + ".png";
      resp = SendUploadServerRequest(upload_url, ent_id, file_name, true);
      if (resp.StatusCode == HttpStatusCode.OK)
      {
        string upload_url = GetUploadUrlJS(resp.Content);
        PutUploadHC (upload_url, file_name, "C:\\Temp\\fc_part.png", true);
      }
    }
  }
  /// <summary>
  /// Serializes as {"data":{"type":"jobinstructions","attributes":{...}}}, the shape CreateJob
  /// posts.
  /// </summary>
  public class JobInstBodyJS
  {
     public JobInstJS data;
     public JobInstBodyJS (string tenant_ID, string part_name, string comments)
     {
        data = new JobInstJS(tenant_ID, part_name, comments);
     }
  }
  public class JobInstJS
  {
    public string type;
    public JobInstAttrsJS attributes;
    public JobInstJS (string tenant_ID, string part_name, string comments)
    {
      type = "jobinstructions";
      // endProductName is always sent as an empty string.
      attributes = new JobInstAttrsJS { name = part_name, description = comments, tenantId = tenant_ID, endProductName = "" };
    }
  }  
  public class TaskInstRelationshipsJS
  {
    /// <summary>
    /// The workstation and the job are linked through JSON-API relationship objects, each holding a
    /// type and an id.
    /// </summary>
    public WorkstationJS recommendedWorkstation;  // optional if empty string
    public JobInstRelationshipJS jobInstruction;
  }
  public class WorkstationJS
  {
    public WorkstationDataJS data;
  }
  public class WorkstationDataJS
  {
    public string type;
    public string id;
  }
  public class JobInstAttrsJS
  {
    public string tenantId;       // If set must be the same as Job360
    public string name;
    public string description;
    public string endProductName; // optional but must exist in code
  }
  /// <summary>
  /// Wraps a single task as {"data":{...}}; batch bodies skip it and place bare TaskInstJS items in
  /// an array.
  /// </summary>
  public class TaskInstBodyJS
  {
    public TaskInstJS data;
    public TaskInstBodyJS (TaskInstJS task_instructions_js)
    {
      data = task_instructions_js;
    }
  }
  public class TaskInstJS
  {
    public string type;
    public TaskInstAttrsJS attributes;
    public TaskInstRelationshipsJS relationships;
    /// <summary>
    /// The job id is sent as a string in the relationship, while time, task number and other
    /// attributes keep their types.
    /// </summary>
    public TaskInstJS(string tenant_ID, string task_name, int time_est, int task_num, int job_id, string work_station, string descr)
    {
      type = "taskinstructions";
      attributes = new TaskInstAttrsJS
      {
        name = task_name, description = descr,
        executionTimePerQuantityInMins = time_est, taskNumber = task_num, tenantId = tenant_ID
      };
      relationships = new TaskInstRelationshipsJS
      {
        recommendedWorkstation = new WorkstationJS
        {
          data = new WorkstationDataJS
          {
            type = "workstations",
            id = work_station
          }
        },
        jobInstruction = new JobInstRelationshipJS
        {
          data = new JobInstReleationshipDataJS
          {
            type = "jobinstructions",
            id = job_id.ToString()
          }
        }
      };
    }
  }
  public class JobInstRelationshipJS
  {
    public JobInstReleationshipDataJS data;
  }
  public class JobInstReleationshipDataJS
  {
    public string type;
    public string id;
  }
  public class TaskInstAttrsJS
  {
    public string name;
    /// <summary>
    /// This default is always replaced, because the TaskInstJS constructor assigns description.
    /// </summary>
    public string description = "<p>html task </p><p>desciption </p><p>here...</p>";
    public int executionTimePerQuantityInMins;
    public int taskNumber;
    public string tenantId;       // If set must be the same as Job360
   }
  public class TaskConsumedComponents
  {
    public int componentId;     // Tool id from tool catalog
    public int quantity;
  }
  /// <summary>
  /// The id is declared as a string, so the serializer reads either quoted or numeric ids;
  /// GetTaskIds converts them to int.
  /// </summary>
  public class IdAttr { public string id; }
  public class SingleIdAttr
  {
    public IdAttr data;
  }
  public class IdListJS
  {
    public List<IdAttr> data;
  }
  /// <summary>
  /// Holds one setup's data: ProjectCyreren stores the server task id once CreateTasks has parsed
  /// it, and SeqNumber is sent as taskNumber. The three path properties name local files that are
  /// read or uploaded only if they exist.
  /// </summary>
  public class FcSetupData
  {
    private string name;
    private int time;
    private bool enabled;
    private string image_file;
    private string setup_sheet;
    private string setup_descr;
    private int j360_seq_num;
    private int j360_id;

    public int ProjectCyreren
    {
      get { return j360_id; }
      set { j360_id = value; }
    }
    public string Name
    {
      get { return name; }
      set { name = value; }
    }
    public bool Enabled
    {
      get { return enabled; }
      set { enabled = value; }
    }
    public string ImageFile
    {
      get { return image_file; }
      set { image_file = value; }
    }
    public string SetupSheet
    {
      get { return setup_sheet; }
      set { setup_sheet = value; }
    }
    public string SetupDescr
    {
      get { return setup_descr; }
      set { setup_descr = value; }
    }
    public int Time
    {
      get { return time; }
      set { time = value; }
    }
    public int SeqNumber
    {
      get { return j360_seq_num; }
      set { j360_seq_num = value; }
    }
    public FcSetupData (string name, int time)
    {
      this.name = name;
      this.time = time;
    }
  }
  public class FcPartData
  {
    private string part_name;
    private string part_comments;
    public string PartName
    {
      get { return part_name; }
      set { part_name = value; }
    }
    public string Comments
    {
      get { return part_comments; }
      set { part_comments = value; }
    }
    public FcPartData (string name, string comments)
    {
      part_name = name;
      part_comments = comments;
    }
  }
  
  public class FcStockData
  {
    private double length;
    private double width;
    private double depth;
    private double diam;
    private FeatureCAM.tagFMStockType stock_type;

    public FeatureCAM.tagFMStockType StockType
    {
      get { return stock_type; }
      set { stock_type = value; }
    }
    public void SetDims(double len, double width, double depth, double diam)
    {
      this.length = len;
      this.width = width;
      this.depth = depth;
      this.diam = diam;
    }
    /// <summary>
    /// Builds an RTF fragment, with \b and \b0 switching bold on and off. A block of 10 by 5 by 2
    /// gives "\b Block: \b0 10.00 x5.00 x2.00", and a round bar uses length and diameter. A solid
    /// model still appends "0x0x0", and any other type gives "Unknown0x0x0".
    /// </summary>
    public string StockDescription()
    {
      string strDescr = "Unknown";
      string strInfo = "0x0x0";
      switch (StockType)
      {
        case FeatureCAM.tagFMStockType.eST_Block:
          {
            strDescr = "\\b Block: \\b0 ";
            strInfo = String.Format("{0:F2} x{1:F2} x{2:F2}", length, width, depth);
            break;
          }
        case FeatureCAM.tagFMStockType.eST_Round:
          {
            strDescr = "\\b Round: \\b0 ";
            strInfo = String.Format("{0:F2} x{1:F2}", length, diam);
            break;
          }
        case FeatureCAM.tagFMStockType.eST_UserDefined:
          {
            strDescr = "\\b Solid model: \\b0 ";
            break;
          }
      }
      return strDescr + strInfo;
    }
  
  }
}
