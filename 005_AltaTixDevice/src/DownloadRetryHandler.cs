using System;
using System.Threading.Tasks;
using Microsoft.Extensions.Logging;

namespace AltaTix.Device
{
    /// <summary>
    /// Handles retry logic for download attempts with configurable retry policies
    /// </summary>
    internal class DownloadRetryHandler
    {
        private readonly int _MaxRetries;
        private readonly int _RetryDelayMs;
        private readonly ILogger? _Logger;

        public string FinalStatus { get; private set; } = "OK";

        public DownloadRetryHandler(int maxRetries, int retryDelayMs, ILogger? logger = null)
        {
            _MaxRetries = maxRetries;
            _RetryDelayMs = retryDelayMs;
            _Logger = logger;
        }

        /// <summary>
        /// Executes an operation with retry logic based on return status
        /// </summary>
        /// <param name="operation">Async operation that returns a status string</param>
        /// <returns>Task representing the retry operation</returns>
        public async Task ExecuteWithRetryAsync(Func<Task<string>> operation)
        {
            for (int retry = 0; retry < _MaxRetries; retry++)
            {
                try
                {
                    FinalStatus = await operation();

                    if (FinalStatus == "OK")
                    {
                        if (retry > 0)
                        {
                            _Logger?.LogInformation("Operation succeeded after {RetryCount} retries", retry);
                        }
                        break; // Success, exit retry loop
                    }

                    // Handle retry for non-OK status
                    await HandleRetryAsync(retry, FinalStatus);
                }
                catch (Exception ex)
                {
                    FinalStatus = $"Error: {ex.Message}";
                    _Logger?.LogWarning(ex, "Operation failed on attempt {AttemptNumber}: {Message}", retry + 1, ex.Message);

                    // Handle retry for exceptions
                    await HandleRetryAsync(retry, FinalStatus);
                }
            }
        }

        private async Task HandleRetryAsync(int currentRetry, string status)
        {
            if (currentRetry < _MaxRetries - 1)
            {
                _Logger?.LogInformation("Download failed: {Status}. Retrying in {DelayMs}ms (attempt {AttemptNumber}/{MaxRetries})", 
                    status, _RetryDelayMs, currentRetry + 2, _MaxRetries);
                await Task.Delay(_RetryDelayMs);
            }
            else
            {
                _Logger?.LogWarning("Download failed after {MaxRetries} attempts: {Status}", _MaxRetries, status);
            }
        }
    }
}
