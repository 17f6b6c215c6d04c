using App.Uploads;

namespace App.Uploads {
  internal sealed class SessionCommand:SessionBase {
    public SessionCommand(object owner,object context,TransferController controller):base(owner,context) {
      transferController=controller;
    }

    public void WriteEmptyValue(string target) {
      SetRemotePath(target);
      DeleteResource();
    }

    public void ReplaceHistory(string target) {
      Request request=new Request();
      // The request must be filled in before the history is cleared, so a ProviderException thrown
      // here leaves the existing history untouched.
      FetchResource("",target,"",request);
      // Clearing before adding leaves exactly one request in the history.
      GetResources().Clear();
      GetResources().Add(request);
      SetRemotePath(target);
      DownloadFile();
    }

    public bool TryExecute(string target) {
      Request request=new Request();
      bool succeeded;
      try {
        FetchResource("",target,"",request);
        succeeded=true;
      } catch(ProviderException) {
        succeeded=false;
      }
      return succeeded;
    }

    public void PollUntilIdle(string target) {
      SetRemotePath(target);
      // The do-while calls ListResources at least once, even when GetResourceMarker already yields
      // nothing.
      do {
        ListResources();
      } while(TextLength(GetResourceMarker())>0);
    }

    public void SelectItem(string target,string item) {
      SetRemotePath(target);
      CreateFolder(item);
    }

    public void Reload(string target) {
      WriteEmptyValue(target);
    }

    public void AppendWithValue(string target,string value) {
      Request request=new Request();
      FetchResource("",target,"",request);
      request.SetName(value);
      GetResources().Clear();
      GetResources().Add(request);
      SetRemotePath(target);
      UpdateResource();
    }

    public void ActivateWith(string target,string value) {
      SetRemotePath(target);
      SetOverwrite(true);
      UploadFile(value);
    }

    private TransferController transferController;
  }
}
