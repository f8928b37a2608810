/*
 * Holds three meter identification values, set once in the constructor and exposed only through
 * read-only properties, with ToString for display.
 */
namespace TeldaLor.PcLink.Meter.Record
{
    public class MeterInfo
    {

        private string projectNo;
        private  string subModel;
        private int userNumber; 

        public MeterInfo(string projectNo, string subModel, int userNumber) {
            this.projectNo = projectNo;
            this.subModel = subModel;
            this.userNumber = userNumber;
        }

        public string ProjectNo
        {
            get {
                return projectNo;
            }
        }

        public string SubModel
        {
            get
            {
                return subModel;
            }
        }

        public int UserNumber
        {
            get
            {
                return userNumber;
            }
        }

        /// <summary>
        /// Builds one line such as "ProjectNo:P1,SubModel:S1,UserNumber(...):2"; the user count is
        /// printed as stored, whatever its value.
        /// </summary>
        public override string ToString()
        {
            return "ProjectNo:" + this.ProjectNo + ",SubModel:" + this.SubModel + ",UserNumber( 0 or 1 means single user ,2 means 2 users,4 means 4 users):" + this.UserNumber;
        }

    }
}
