/*
 * Collects creation errors and the ids of finished elements in memory, and on each finished
 * element publishes progress to a shared memory segment if one has been set. ReportError only
 * appends; ReportObjectFinishedCreating appends and then writes the whole id list, so finishes
 * reported before SetSharedMemoryObject are recorded and then included in the first write made
 * after it.
 */
using System.Collections.Generic;

using RFAShare = Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory;
using ErrorCode = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions.ErrorCode;
using CreatorError = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions.CreatorError;


namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    class CreatorLogWriter : ICreatorLogWriter
    {
        private RFAShare.MemoryMapShare _shareMemory;
        private List<CreatorError> _errorCodes = new List<CreatorError>();
        private List<uint> _objectsFinishedCreating = new List<uint>();

        public CreatorLogWriter()
        {
        }

        public void ReportError(uint elementId, ErrorCode errorCode, string additionalInformation)
        {
            _errorCodes.Add(new CreatorError(elementId, errorCode, additionalInformation));
        }


        public void ReportObjectFinishedCreating(uint elementId)
        {
            _objectsFinishedCreating.Add(elementId);
            WriteSharedMemoryData();
        }

        /// <summary>
        /// Returns the live list, not a copy, so later reports appear in it and changes made by a
        /// caller affect this writer.
        /// </summary>
        public List<CreatorError> GetErrorLists()
        {
            return _errorCodes;
        }

        public void SetSharedMemoryObject(RFAShare.MemoryMapShare shareMemory)
        {
            _shareMemory = shareMemory;
        }

        public List<uint> GetObjectsFinishedCreating()
        {
            return _objectsFinishedCreating;
        }

        private void WriteSharedMemoryData()
        {
            // Before SetSharedMemoryObject is called, or after it is given null, finishes are
            // recorded but nothing is written.
            if (_shareMemory != null)
            {
                RFAShare.RevitSharedData sharedData = new RFAShare.RevitSharedData();
                sharedData.RunningStatus = RFAShare.RevitSharedData.RevitRunningStatus.Normal;
                // Errors are sent as an empty list; the collected errors stay in this object and
                // are exposed by GetErrorLists.
                sharedData.Errors = new List<CreatorError>();
                sharedData.ObjectsFinishedCreating = _objectsFinishedCreating;

                // Only need to update the object that one creating count.
                _shareMemory.WriteData<RFAShare.RevitSharedData>(RFAShare.MemoryMapShare.SegmentIndex.RevitCreatingItemCount, sharedData);
            }
        }
    }
}
